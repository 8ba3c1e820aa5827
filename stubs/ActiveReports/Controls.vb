' Stand-in for the DataDynamics ActiveReports report engine: the sections, controls and
' enums that rptYA0401 uses. It keeps their settings and texts; it draws nothing.

Public Enum NewPage
    None
    Before
    After
End Enum

Public Enum RepeatStyle
    None
    All
    OnPageIncludeNoDetail
End Enum

Public Enum GroupKeepTogether
    None
    FirstDetail
End Enum

Public Enum SummaryType
    None
    SubTotal
    PageCount
End Enum

Public Enum SummaryRunning
    None
    Group
    All
End Enum

Public Class ReportControl
    Public Property Name As String
    Public Property Visible As Boolean = True
End Class

Public Class TextControl
    Inherits ReportControl
    Public Property Text As String = ""
End Class

Public Class Label
    Inherits TextControl
End Class

Public Class TextBox
    Inherits TextControl
    Private mobjValue As Object
    Public Property DataField As String = ""
    Public Property SummaryType As SummaryType
    Public Property SummaryRunning As SummaryRunning
    Public Property SummaryGroup As String = ""

    ' Setting the value prints it as text.
    Public Property Value As Object
        Get
            Return mobjValue
        End Get
        Set(ByVal value As Object)
            mobjValue = value
            Me.Text = Convert.ToString(value)
        End Set
    End Property
End Class

Public Class Shape
    Inherits ReportControl
End Class

Public Class Line
    Inherits ReportControl
End Class

Public Class Section
    Public Event Format As EventHandler
    Public Event BeforePrint As EventHandler
    Public Event AfterPrint As EventHandler
    Public Property Name As String
    Public Property NewPage As NewPage
    Public Property KeepTogether As Boolean
    Public ReadOnly Property Controls As New List(Of ReportControl)

    Friend Sub RaiseFormat()
        RaiseEvent Format(Me, EventArgs.Empty)
    End Sub

    ' BeforePrint, then the texts of the visible labels and text boxes, then AfterPrint.
    Friend Sub Print(ByVal objPrinted As PrintedSection)
        RaiseEvent BeforePrint(Me, EventArgs.Empty)
        For Each objControl In Me.Controls.OfType(Of TextControl)().Where(Function(c) c.Visible)
            objPrinted.Texts(objControl.Name) = objControl.Text
        Next
        RaiseEvent AfterPrint(Me, EventArgs.Empty)
    End Sub
End Class

Public Class ReportHeader
    Inherits Section
End Class

Public Class PageHeader
    Inherits Section
End Class

Public Class GroupHeader
    Inherits Section
    Public Property DataField As String = ""
    Public Property RepeatStyle As RepeatStyle
    Public Property GroupKeepTogether As GroupKeepTogether
End Class

Public Class Detail
    Inherits Section
End Class

Public Class GroupFooter
    Inherits Section
End Class

Public Class PageFooter
    Inherits Section
End Class

Public Class ReportFooter
    Inherits Section
End Class

Public Class SectionCollection
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, Section)
    Protected Overrides Function GetKeyForItem(ByVal objSection As Section) As String
        Return objSection.Name
    End Function
End Class

Public Class Field
    Public Property Value As Object
End Class

Public Class FieldCollection
    Inherits Dictionary(Of String, Field)
    Public Overloads Sub Add(ByVal strName As String)
        MyBase.Add(strName, New Field)
    End Sub
End Class

' A printed section: its name and the texts of its visible labels and text boxes by name.
Public Class PrintedSection
    Public Property Name As String
    Public ReadOnly Property Texts As New Dictionary(Of String, String)
End Class

''' <summary>
''' A page here is only the list of sections printed on it with their texts, whereas an
''' ActiveReports page is a drawn canvas.
''' </summary>
Public Class Page
    Inherits List(Of PrintedSection)
End Class

Public Class Document
    Public ReadOnly Property Pages As New List(Of Page)
End Class
