' Stand-in for DataDynamics ActiveReports (a commercial report engine that no registry serves).
' Only what RptMT2171_Out and mFrmRptPrint call: a layout read from an embedded XML resource,
' unbound fields, DataInitialize/FetchData, group breaks with subtotals, Format events and the page
' layout into a Document. Units are inches, as in ActiveReports.
Option Explicit On

Imports System.Xml

Public Enum SummaryRunning
    None = 0
    Group = 1
    All = 2
End Enum

Public Enum SummaryType
    None = 0
    SubTotal = 1
    GrandTotal = 2
    PageCount = 3
End Enum

Public Class Field
    Public Property Name As String
    Public Property Value As Object
End Class

Public Class FieldCollection
    Private mdic As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

    Public Sub Add(ByVal name As String)
        If Not mdic.ContainsKey(name) Then mdic.Add(name, New Field With {.Name = name})
    End Sub

    Default Public ReadOnly Property Item(ByVal name As String) As Field
        Get
            Return mdic(name)
        End Get
    End Property

    Friend Function Snapshot() As Dictionary(Of String, Object)
        Dim dic As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each f As Field In mdic.Values
            dic(f.Name) = f.Value
        Next
        Return dic
    End Function
End Class

''' <summary>
''' A report control. Labels may be bound too (DataField).
''' </summary>
Public MustInherit Class ARControl
    Public Property Name As String
    Public Property Left As Single
    Public Property Top As Single
    Public Property Width As Single
    Public Property Height As Single
    Public Property Visible As Boolean = True
    Public Property Text As String = ""
    Public Property DataField As String = ""
    Public Property FontSize As Single = 9
    Public Property Bold As Boolean
    Public Property Alignment As StringAlignment = StringAlignment.Near
End Class

Public Class Label
    Inherits ARControl
End Class

Public Class TextBox
    Inherits ARControl
    Public Property SummaryType As SummaryType
    Public Property SummaryRunning As SummaryRunning
    Public Property SummaryGroup As String = ""
    Public Property OutputFormat As String = ""
    Friend mdecSum As Decimal
End Class

Public Class Line
    Inherits ARControl
End Class

''' <summary>
''' Sections here keep their fixed Height and raise only Format. ActiveReports sections can also
''' grow with their content (CanGrow) and raise BeforePrint and AfterPrint.
''' </summary>
Public Class Section
    Public Property Name As String
    Public Property Height As Single
    Public Property Visible As Boolean = True
    Public Property BackColor As Color
    Public ReadOnly Property Controls As New List(Of ARControl)
    Public Event Format(ByVal sender As Object, ByVal e As EventArgs)

    Friend Sub RaiseFormat()
        RaiseEvent Format(Me, EventArgs.Empty)
    End Sub
End Class

Public Class PageHeader
    Inherits Section
End Class

Public Class PageFooter
    Inherits Section
End Class

''' <summary>
''' NewPageBefore is a Boolean here, whereas ActiveReports sets this through the NewPage property,
''' which also offers After and BeforeAfter.
''' </summary>
Public Class GroupHeader
    Inherits Section
    Public Property DataField As String = ""
    ''' <summary>
    ''' True: each group starts on a new page.
    ''' </summary>
    Public Property NewPageBefore As Boolean
End Class

Public Class GroupFooter
    Inherits Section
End Class

Public Class Detail
    Inherits Section
    Friend mReport As ActiveReport

    ''' <summary>
    ''' Adds a bookmark (levels split by a backslash) on the page being laid out.
    ''' </summary>
    Public Sub AddBookmark(ByVal text As String)
        mReport.mBookmarks.Add(text)
    End Sub
End Class

Public Class SectionCollection
    Inherits List(Of Section)

    Default Public Overloads ReadOnly Property Item(ByVal name As String) As Section
        Get
            Return Me.Find(Function(s) s.Name = name)
        End Get
    End Property
End Class

''' <summary>
''' Only unbound data is supported: rows come solely from FetchData after DataInitialize, whereas
''' ActiveReports can also read a DataSource directly.
''' </summary>
Public Class ActiveReport
    Public Class FetchEventArgs
        Inherits EventArgs
        Public Property EOF As Boolean = True
    End Class

    Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
    Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

    Public ReadOnly Property Sections As New SectionCollection
    Public ReadOnly Property Fields As New FieldCollection
    Public ReadOnly Property Document As New Document

    Friend mBookmarks As New List(Of String)
    Private msngMargin As Single
    Private mstrFont As String
    Private mPage As Page
    Private msngY As Single
    Private mdicGroupNo As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Reads the layout from the embedded resource of the report's assembly.
    ''' </summary>
    Public Sub LoadLayout(ByVal type As Type, ByVal resourceName As String)
        Dim doc As New XmlDocument
        Dim sec As Section = Nothing
        Dim ctl As ARControl = Nothing

        Using st As IO.Stream = type.Assembly.GetManifestResourceStream(resourceName)
            doc.Load(st)
        End Using
        With doc.DocumentElement
            Document.PaperWidth = CSng(.GetAttribute("PaperWidth"))
            Document.PaperHeight = CSng(.GetAttribute("PaperHeight"))
            msngMargin = CSng(.GetAttribute("Margin"))
            mstrFont = .GetAttribute("FontName")
        End With
        Document.FontName = mstrFont
        For Each xs As XmlElement In doc.DocumentElement.SelectNodes("Section")
            Select Case xs.GetAttribute("Type")
                Case "PageHeader" : sec = New PageHeader
                Case "PageFooter" : sec = New PageFooter
                Case "Detail" : sec = New Detail With {.mReport = Me}
                Case "GroupHeader"
                    sec = New GroupHeader With {.DataField = xs.GetAttribute("DataField"), .NewPageBefore = xs.GetAttribute("NewPage") = "Before"}
                Case "GroupFooter" : sec = New GroupFooter
            End Select
            sec.Name = xs.GetAttribute("Name")
            sec.Height = CSng(xs.GetAttribute("Height"))
            sec.Visible = xs.GetAttribute("Visible") <> "False"
            For Each xc As XmlElement In xs.SelectNodes("Control")
                Select Case xc.GetAttribute("Type")
                    Case "Label" : ctl = New Label
                    Case "Line" : ctl = New Line
                    Case "TextBox"
                        ctl = New TextBox
                        With CType(ctl, TextBox)
                            If xc.HasAttribute("SummaryType") Then .SummaryType = [Enum].Parse(GetType(SummaryType), xc.GetAttribute("SummaryType"))
                            If xc.HasAttribute("SummaryRunning") Then .SummaryRunning = [Enum].Parse(GetType(SummaryRunning), xc.GetAttribute("SummaryRunning"))
                            .SummaryGroup = xc.GetAttribute("SummaryGroup")
                            .OutputFormat = xc.GetAttribute("OutputFormat")
                        End With
                End Select
                With ctl
                    .Name = xc.GetAttribute("Name")
                    .Left = CSng(xc.GetAttribute("Left"))
                    .Top = CSng(xc.GetAttribute("Top"))
                    .Width = CSng(xc.GetAttribute("Width"))
                    .Height = CSng(xc.GetAttribute("Height"))
                    .Text = xc.GetAttribute("Text")
                    .DataField = xc.GetAttribute("DataField")
                    .Visible = xc.GetAttribute("Visible") <> "False"
                    If xc.HasAttribute("FontSize") Then .FontSize = CSng(xc.GetAttribute("FontSize"))
                    .Bold = xc.GetAttribute("Bold") = "True"
                    Select Case xc.GetAttribute("Align")
                        Case "Center" : .Alignment = StringAlignment.Center
                        Case "Right" : .Alignment = StringAlignment.Far
                    End Select
                End With
                sec.Controls.Add(ctl)
            Next
            Sections.Add(sec)
        Next
    End Sub

    ''' <summary>
    ''' Runs the report into Document: DataInitialize, then FetchData until EOF, with the group
    ''' footers and headers on each break of a group header's field.
    ''' </summary>
    Public Sub Run()
        Dim headers As List(Of GroupHeader) = Sections.OfType(Of GroupHeader).ToList()
        Dim footers As List(Of GroupFooter) = Sections.OfType(Of GroupFooter).ToList()
        Dim detail As Detail = Sections.OfType(Of Detail).FirstOrDefault()
        Dim dicPrev As Dictionary(Of String, Object) = Nothing
        Dim dicCur As Dictionary(Of String, Object)
        Dim intBreak, intK As Integer

        Document.Pages.Clear()
        RaiseEvent DataInitialize(Me, EventArgs.Empty)
        Do
            Dim args As New FetchEventArgs
            RaiseEvent FetchData(Me, args)
            If args.EOF Then Exit Do
            dicCur = Fields.Snapshot()
            intBreak = -1
            If dicPrev Is Nothing Then
                intBreak = 0
            Else
                For intK = 0 To headers.Count - 1
                    If fncText(dicCur, headers(intK).DataField) <> fncText(dicPrev, headers(intK).DataField) Then
                        intBreak = intK
                        Exit For
                    End If
                Next
                If intBreak >= 0 Then
                    For intK = headers.Count - 1 To intBreak Step -1
                        Call subSection(footers(footers.Count - 1 - intK), dicPrev)
                    Next
                End If
            End If
            If intBreak >= 0 Then
                For intK = intBreak To headers.Count - 1
                    Call subGroup_Start(headers(intK))
                    Call subSection(headers(intK), dicCur)
                Next
            End If
            Call subSummary_Add(dicCur)
            Call subSection(detail, dicCur)
            dicPrev = dicCur
        Loop
        If dicPrev IsNot Nothing Then
            For intK = headers.Count - 1 To 0 Step -1
                Call subSection(footers(footers.Count - 1 - intK), dicPrev)
            Next
            Call subPage_End()
        End If
        Call subPageNumbers()
    End Sub

    Private Shared Function fncText(ByVal dic As Dictionary(Of String, Object), ByVal strField As String) As String
        If strField = "" OrElse Not dic.ContainsKey(strField) OrElse dic(strField) Is Nothing Then Return ""
        Return dic(strField).ToString
    End Function

    ''' <summary>
    ''' A new group: its number goes up, its subtotals start again, and a new page when asked.
    ''' </summary>
    Private Sub subGroup_Start(ByVal header As GroupHeader)
        mdicGroupNo(header.Name) = If(mdicGroupNo.ContainsKey(header.Name), mdicGroupNo(header.Name), 0) + 1
        For Each box As TextBox In Sections.SelectMany(Function(s) s.Controls).OfType(Of TextBox)()
            If box.SummaryType = SummaryType.SubTotal And box.SummaryGroup = header.Name Then box.mdecSum = 0
        Next
        If header.NewPageBefore AndAlso mPage IsNot Nothing AndAlso mPage.HasBody Then Call subPage_End()
        If mPage IsNot Nothing AndAlso Not mPage.HasBody Then mPage.GroupNo = New Dictionary(Of String, Integer)(mdicGroupNo)
    End Sub

    Private Sub subSummary_Add(ByVal dicCur As Dictionary(Of String, Object))
        Dim decValue As Decimal

        For Each box As TextBox In Sections.SelectMany(Function(s) s.Controls).OfType(Of TextBox)()
            If (box.SummaryType = SummaryType.SubTotal Or box.SummaryType = SummaryType.GrandTotal) AndAlso _
               Decimal.TryParse(fncText(dicCur, box.DataField), Globalization.NumberStyles.Any, Nothing, decValue) Then
                box.mdecSum += decValue
            End If
        Next
    End Sub

    ''' <summary>
    ''' Binds the section's controls, raises Format and lays it out when it is visible.
    ''' </summary>
    Private Sub subSection(ByVal sec As Section, ByVal dicValues As Dictionary(Of String, Object))
        Call subBind(sec, dicValues)
        sec.RaiseFormat()
        If Not sec.Visible Or sec.Height <= 0 Then Exit Sub
        If mPage Is Nothing Then Call subPage_Start()
        If mPage.HasBody AndAlso msngY + sec.Height > Document.PaperHeight - msngMargin - fncHeight(GetType(PageFooter)) Then
            Call subPage_End()
            Call subPage_Start()
        End If
        Call subDraw(sec)
        mPage.HasBody = True
    End Sub

    Private Sub subBind(ByVal sec As Section, ByVal dicValues As Dictionary(Of String, Object))
        For Each ctl As ARControl In sec.Controls
            Dim box As TextBox = TryCast(ctl, TextBox)
            If box IsNot Nothing AndAlso (box.SummaryType = SummaryType.SubTotal Or box.SummaryType = SummaryType.GrandTotal) Then
                box.Text = Format(box.mdecSum, IIf(box.OutputFormat = "", "0", box.OutputFormat))
            ElseIf ctl.DataField <> "" Then
                ctl.Text = fncText(dicValues, ctl.DataField)
            End If
        Next
    End Sub

    Private Function fncHeight(ByVal typ As Type) As Single
        Dim sec As Section = Sections.Find(Function(s) s.GetType() Is typ)
        Return If(sec Is Nothing OrElse Not sec.Visible, 0, sec.Height)
    End Function

    Private Sub subPage_Start()
        mPage = New Page With {.GroupNo = New Dictionary(Of String, Integer)(mdicGroupNo)}
        Document.Pages.Add(mPage)
        msngY = msngMargin
        Dim header As Section = Sections.OfType(Of PageHeader).FirstOrDefault()
        If header IsNot Nothing Then
            Call subBind(header, Fields.Snapshot())
            header.RaiseFormat()
            If header.Visible Then Call subDraw(header)
        End If
    End Sub

    Private Sub subPage_End()
        If mPage Is Nothing Then Exit Sub
        Dim footer As Section = Sections.OfType(Of PageFooter).FirstOrDefault()
        If footer IsNot Nothing Then
            footer.RaiseFormat()
            msngY = Document.PaperHeight - msngMargin - footer.Height
            If footer.Visible Then Call subDraw(footer)
        End If
        mPage = Nothing
    End Sub

    Private Sub subDraw(ByVal sec As Section)
        If Not sec.BackColor.IsEmpty Then
            mPage.Items.Add(New PageItem With {.Kind = PageItemKind.Fill, .X = msngMargin, .Y = msngY, _
                .Width = Document.PaperWidth - 2 * msngMargin, .Height = sec.Height, .Color = sec.BackColor})
        End If
        For Each ctl As ARControl In sec.Controls
            If ctl.Visible Then
                Dim item As New PageItem With {.X = msngMargin + ctl.Left, .Y = msngY + ctl.Top, .Width = ctl.Width, _
                    .Height = ctl.Height, .Text = ctl.Text, .FontSize = ctl.FontSize, .Bold = ctl.Bold, .Alignment = ctl.Alignment, .Color = Color.Black}
                If TypeOf ctl Is Line Then item.Kind = PageItemKind.Line
                Dim box As TextBox = TryCast(ctl, TextBox)
                If box IsNot Nothing AndAlso box.SummaryType = SummaryType.PageCount Then item.PageCount = box
                mPage.Items.Add(item)
            End If
        Next
        For Each strMark As String In mBookmarks
            Document.Bookmarks.Add(New KeyValuePair(Of String, Integer)(strMark, Document.Pages.Count))
        Next
        mBookmarks.Clear()
        msngY += sec.Height
    End Sub

    ''' <summary>
    ''' Page numbers: running over the group or the whole report, or the group's page count.
    ''' </summary>
    Private Sub subPageNumbers()
        Dim intP As Integer

        For intP = 0 To Document.Pages.Count - 1
            For Each item As PageItem In Document.Pages(intP).Items
                If item.PageCount IsNot Nothing Then
                    Dim box As TextBox = item.PageCount
                    Dim pagesOfGroup As List(Of Page) = Document.Pages.FindAll(Function(p) box.SummaryGroup = "" OrElse _
                        fncGroupNo(p, box.SummaryGroup) = fncGroupNo(Document.Pages(intP), box.SummaryGroup))
                    Select Case box.SummaryRunning
                        Case SummaryRunning.All : item.Text = (intP + 1).ToString
                        Case SummaryRunning.Group : item.Text = (pagesOfGroup.IndexOf(Document.Pages(intP)) + 1).ToString
                        Case Else : item.Text = pagesOfGroup.Count.ToString
                    End Select
                End If
            Next
        Next
    End Sub

    Private Shared Function fncGroupNo(ByVal p As Page, ByVal strGroup As String) As Integer
        Return If(p.GroupNo.ContainsKey(strGroup), p.GroupNo(strGroup), 0)
    End Function
End Class
