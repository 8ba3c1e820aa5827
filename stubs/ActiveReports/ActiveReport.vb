' Stand-in for the DataDynamics ActiveReports report engine: loads a layout, runs the report's
' events over a DataTable, breaks groups and pages, and keeps each page's printed texts.
' It draws nothing.

Public Class ActiveReport
    Public Event DataInitialize As EventHandler
    Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)
    Public ReadOnly Property Sections As New SectionCollection
    Public ReadOnly Property Fields As New FieldCollection
    Public ReadOnly Property Document As New Document
    ''' <summary>
    ''' DataSource accepts only a DataTable in this stub, whereas in ActiveReports it is an Object
    ''' that can also be set to other data sources such as a DataSet or DataView.
    ''' </summary>
    Public Property DataSource As DataTable

    Private mobjPage As Page
    Private mblnBreakPending As Boolean
    Private mobjGroups As List(Of GroupHeader)
    Private mobjFooters As List(Of GroupFooter)
    Private mintOpen As Integer
    Private ReadOnly mobjStart As New Dictionary(Of String, Integer)
    Private ReadOnly mobjSums As New Dictionary(Of TextBox, Decimal)
    Private ReadOnly mobjDeferred As New List(Of (Section As Section, Printed As PrintedSection, Group As String, Texts As Dictionary(Of TextBox, String)))

    ''' <summary>
    ''' FetchEventArgs has no members here, unlike ActiveReports, whose FetchEventArgs carries the
    ''' EOF flag an unbound report sets to end its data.
    ''' </summary>
    Public Class FetchEventArgs
        Inherits EventArgs
    End Class

    ' Makes the sections and their controls in file order from the layout XML embedded in the
    ' type's assembly; each attribute sets the property of its name.
    Public Sub LoadLayout(ByVal objType As Type, ByVal strResourceName As String)
        Using objStream = objType.Assembly.GetManifestResourceStream(strResourceName)
            For Each xSection In XElement.Load(objStream).Elements()
                Dim objSection = CType(Create(xSection), Section)
                For Each xControl In xSection.Elements()
                    objSection.Controls.Add(CType(Create(xControl), ReportControl))
                Next
                Me.Sections.Add(objSection)
            Next
        End Using
    End Sub

    Private Shared Function Create(ByVal xElement As XElement) As Object
        Dim objItem = Activator.CreateInstance(Type.GetType("DataDynamics.ActiveReports." & xElement.Name.LocalName, True))
        For Each xAttribute In xElement.Attributes()
            Dim objProperty = objItem.GetType().GetProperty(xAttribute.Name.LocalName)
            objProperty.SetValue(objItem, If(objProperty.PropertyType.IsEnum,
                [Enum].Parse(objProperty.PropertyType, xAttribute.Value),
                Convert.ChangeType(xAttribute.Value, objProperty.PropertyType)))
        Next
        Return objItem
    End Function

    Public Sub Run()
        mobjGroups = Me.Sections.OfType(Of GroupHeader)().ToList()
        ' A footer pairs with its header by nesting: the last footer closes the first group.
        mobjFooters = Me.Sections.OfType(Of GroupFooter)().Reverse().ToList()
        For Each objColumn As DataColumn In Me.DataSource.Columns
            Me.Fields.Add(objColumn.ColumnName)
        Next
        RaiseEvent DataInitialize(Me, EventArgs.Empty)
        For Each objBox In Me.Sections.SelectMany(Function(s) s.Controls.OfType(Of TextBox)()).Where(Function(b) b.SummaryType = SummaryType.SubTotal)
            mobjSums(objBox) = 0D
        Next

        Dim objKeys() As Object = Nothing
        For Each objRow As DataRow In Me.DataSource.Rows
            For Each objColumn As DataColumn In Me.DataSource.Columns
                Me.Fields(objColumn.ColumnName).Value = objRow(objColumn)
            Next
            RaiseEvent FetchData(Me, New FetchEventArgs)
            Dim objNewKeys = mobjGroups.Select(Function(g) Me.Fields(g.DataField).Value).ToArray()
            Dim intBreak = 0
            If objKeys IsNot Nothing Then
                Do While intBreak < mobjGroups.Count AndAlso Object.Equals(objKeys(intBreak), objNewKeys(intBreak))
                    intBreak += 1
                Loop
            End If
            objKeys = objNewKeys
            CloseGroups(intBreak)
            For intLevel = intBreak To mobjGroups.Count - 1
                PrintSection(mobjGroups(intLevel))
                mintOpen = intLevel + 1
            Next
            PrintSection(Me.Sections("Detail"))
        Next
        CloseGroups(0)
        PrintSection(Me.Sections("ReportFooter"))
        PrintSection(Me.Sections("PageFooter"), True)
        RunDeferred("")
    End Sub

    ' Prints the footers of the open groups from the innermost down to intLevel, each followed by
    ' the sections of its group that waited for its page total.
    Private Sub CloseGroups(ByVal intLevel As Integer)
        For intIndex = mintOpen - 1 To intLevel Step -1
            PrintSection(mobjFooters(intIndex))
            RunDeferred(mobjGroups(intIndex).Name)
            mintOpen = intIndex
        Next
    End Sub

    Private Sub StartPage()
        If mobjPage IsNot Nothing Then PrintSection(Me.Sections("PageFooter"), True)
        mobjPage = New Page
        Me.Document.Pages.Add(mobjPage)
        mblnBreakPending = False
        If Me.Document.Pages.Count = 1 Then PrintSection(Me.Sections("ReportHeader"), True)
        PrintSection(Me.Sections("PageHeader"), True)
        For Each objHeader In mobjGroups.Take(mintOpen).Where(Function(g) g.RepeatStyle <> RepeatStyle.None)
            PrintSection(objHeader, True)
        Next
    End Sub

    ' blnRepeat: a page's own or repeated section, which never breaks the page nor starts a group.
    Private Sub PrintSection(ByVal objSection As Section, Optional ByVal blnRepeat As Boolean = False)
        Dim objBoxes = objSection.Controls.OfType(Of TextBox)().ToList()
        For Each objBox In objBoxes.Where(Function(b) b.DataField <> "" AndAlso b.SummaryType = SummaryType.None)
            objBox.Value = Me.Fields(objBox.DataField).Value
        Next
        If TypeOf objSection Is Detail Then
            For Each objBox In mobjSums.Keys.ToList()
                mobjSums(objBox) += CDec(Me.Fields(objBox.DataField).Value)
            Next
        End If
        objSection.RaiseFormat()

        If mobjPage Is Nothing OrElse (objSection.Controls.Count > 0 AndAlso Not blnRepeat AndAlso
                (mblnBreakPending OrElse (objSection.NewPage = NewPage.Before AndAlso
                    mobjPage.Any(Function(p) p.Name <> "PageHeader" AndAlso Me.Sections(p.Name).Controls.Count > 0)))) Then
            StartPage()
        End If
        If TypeOf objSection Is GroupHeader AndAlso Not blnRepeat Then
            mobjStart(objSection.Name) = Me.Document.Pages.Count
            For Each objBox In mobjSums.Keys.Where(Function(b) b.SummaryGroup = objSection.Name).ToList()
                mobjSums(objBox) = 0D
            Next
        End If

        For Each objBox In objBoxes
            If objBox.SummaryType = SummaryType.SubTotal Then objBox.Text = mobjSums(objBox).ToString()
            If objBox.SummaryType = SummaryType.PageCount AndAlso objBox.SummaryRunning = SummaryRunning.All Then
                objBox.Text = CStr(Me.Document.Pages.Count)
            ElseIf objBox.SummaryType = SummaryType.PageCount AndAlso objBox.SummaryRunning = SummaryRunning.Group Then
                objBox.Text = CStr(Me.Document.Pages.Count - mobjStart(objBox.SummaryGroup) + 1)
            End If
        Next
        Dim objPrinted As New PrintedSection With {.Name = objSection.Name}
        mobjPage.Add(objPrinted)
        ' A page total is known only when its group (or the report) ends: the section waits.
        Dim objTotal = objBoxes.FirstOrDefault(AddressOf IsPageTotal)
        If objTotal Is Nothing Then
            objSection.Print(objPrinted)
        Else
            mobjDeferred.Add((objSection, objPrinted, objTotal.SummaryGroup, objBoxes.ToDictionary(Function(b) b, Function(b) b.Text)))
        End If
        If objSection.NewPage = NewPage.After Then mblnBreakPending = True
    End Sub

    Private Shared Function IsPageTotal(ByVal objBox As TextBox) As Boolean
        Return objBox.SummaryType = SummaryType.PageCount AndAlso objBox.SummaryRunning = SummaryRunning.None
    End Function

    ' Prints the waiting copies of strGroup's sections ("" for the report) in order, each with its
    ' own texts and the page total.
    Private Sub RunDeferred(ByVal strGroup As String)
        Dim intTotal = Me.Document.Pages.Count - If(strGroup = "", 0, mobjStart(strGroup) - 1)
        For Each objItem In mobjDeferred.Where(Function(d) d.Group = strGroup).ToList()
            For Each objPair In objItem.Texts
                objPair.Key.Text = If(IsPageTotal(objPair.Key), CStr(intTotal), objPair.Value)
            Next
            objItem.Section.Print(objItem.Printed)
            mobjDeferred.Remove(objItem)
        Next
    End Sub
End Class
