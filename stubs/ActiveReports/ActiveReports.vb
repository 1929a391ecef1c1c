' Plain stand-in for the DataDynamics ActiveReports engine, which no registry serves (a renderer is
' not rebuilt). It loads the .rpx layout, raises the report's events in the engine's order, binds
' fields, breaks groups and pages, and records each printed section as one line of text; its printer
' writes those pages to standard output.
Imports System.Xml

Namespace DataDynamics.ActiveReports

    Public Enum GroupKeepTogether
        None
        FirstDetail
        All
    End Enum

    Public Enum NewPage
        None
        Before
    End Enum

    Public Enum RepeatStyle
        None
        OnPageIncludeNoDetail
    End Enum

    Public Class ARControl
        Public Name As String
        Public Visible As Boolean = True
    End Class

    Public Class Label
        Inherits ARControl
        Public Text As String = ""
    End Class

    Public Class TextBox
        Inherits Label
        Public DataField As String = ""
        Public OutputFormat As String = ""
        Private mobjValue As Object

        ''' <summary>Setting the value shows it in OutputFormat.</summary>
        Public Property Value As Object
            Get
                Return mobjValue
            End Get
            Set(ByVal objValue As Object)
                mobjValue = objValue
                If OutputFormat <> "" AndAlso TypeOf objValue Is IFormattable Then
                    Text = CType(objValue, IFormattable).ToString(OutputFormat, Nothing)
                Else
                    Text = Convert.ToString(objValue)
                End If
            End Set
        End Property
    End Class

    Public Class Line
        Inherits ARControl
    End Class

    Public Class Shape
        Inherits ARControl
    End Class

    Public Class Section
        Public Name As String
        Public Visible As Boolean = True
        Public ReadOnly Controls As New List(Of ARControl)
        Public Event Format As EventHandler
        Public Event BeforePrint As EventHandler
        Public Event AfterPrint As EventHandler

        ''' <summary>Binds the fields, formats, and adds the visible texts to the page as one line.</summary>
        Friend Sub subPrint(ByVal objFields As FieldCollection, ByVal lstPage As List(Of String))
            For Each txt In Controls.OfType(Of TextBox)()
                If objFields.ContainsKey(txt.DataField) Then txt.Value = objFields(txt.DataField).Value
            Next
            RaiseEvent Format(Me, EventArgs.Empty)
            If Visible Then
                lstPage.Add(String.Join(" ", From lbl In Controls.OfType(Of Label)()
                                             Where lbl.Visible AndAlso lbl.Text <> "" Select lbl.Text))
            End If
            ' In this stub BeforePrint and AfterPrint are raised back to back with nothing
            ' rendered between them, and a page is only a list of text lines, unlike
            ' ActiveReports, which renders each section in between.
            RaiseEvent BeforePrint(Me, EventArgs.Empty)
            RaiseEvent AfterPrint(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class GroupHeader
        Inherits Section
        Public DataField As String = ""
        ''' <summary>
        ''' Run reads only DataField and NewPage. GroupKeepTogether, KeepTogether and RepeatStyle
        ''' are ignored in this stub, whereas ActiveReports uses them to keep a group together and
        ''' to repeat headers on new pages.
        ''' </summary>
        Public GroupKeepTogether As GroupKeepTogether
        Public KeepTogether As Boolean
        Public NewPage As NewPage
        Public RepeatStyle As RepeatStyle
    End Class

    Public Class Field
        Public Value As Object
    End Class

    Public Class FieldCollection
        Inherits Dictionary(Of String, Field)

        Public Overloads Sub Add(ByVal strName As String)
            Add(strName, New Field)
        End Sub
    End Class

    Public Class Printer
        Public PrinterName As String = ""
    End Class

    Public Class Document
        Public ReadOnly Pages As New List(Of List(Of String))
        Public ReadOnly Printer As New Printer

        ''' <summary>Writes each page, headed by the printer's name, to standard output.</summary>
        Public Sub Print(ByVal blnShowDialog As Boolean, ByVal blnShowProgress As Boolean)
            ' Both arguments are ignored, and pages go to standard output under the printer name.
            ' ActiveReports instead sends them to the named printer and can show the print and
            ' progress dialogs.
            For intPage As Integer = 0 To Pages.Count - 1
                Console.WriteLine("==== {0} page {1} ====", Printer.PrinterName, intPage + 1)
                Pages(intPage).ForEach(AddressOf Console.WriteLine)
            Next
        End Sub
    End Class

    Public Class ActiveReport
        Public Class FetchEventArgs
            Inherits EventArgs
            Public EOF As Boolean
        End Class

        Public ReadOnly Sections As New Dictionary(Of String, Section)
        Public ReadOnly Fields As New FieldCollection
        Public ReadOnly Document As New Document
        Public Event DataInitialize As EventHandler
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)

        ''' <summary>Builds the sections and controls from the layout resource in type's assembly.</summary>
        Public Sub LoadLayout(ByVal objType As Type, ByVal strResource As String)
            Dim xml As New XmlDocument
            Using st = objType.Assembly.GetManifestResourceStream(strResource)
                xml.Load(st)
            End Using
            For Each xmlSection As XmlElement In xml.SelectNodes("/ActiveReportsLayout/Sections/Section")
                Dim objSection = CType(Activator.CreateInstance(GetType(Section).Assembly.GetType(
                    GetType(Section).Namespace & "." & xmlSection.GetAttribute("Type"))), Section)
                objSection.Name = xmlSection.GetAttribute("Name")
                For Each xmlControl As XmlElement In xmlSection.SelectNodes("Control")
                    Dim objControl As ARControl
                    Select Case xmlControl.GetAttribute("Type")
                        Case "AR.Field"
                            objControl = New TextBox With {.DataField = xmlControl.GetAttribute("DataField"),
                                .OutputFormat = xmlControl.GetAttribute("OutputFormat"), .Text = xmlControl.GetAttribute("Text")}
                        Case "AR.Label"
                            objControl = New Label With {.Text = xmlControl.GetAttribute("Text")}
                        Case "AR.Line"
                            objControl = New Line
                        Case Else
                            objControl = New Shape
                    End Select
                    objControl.Name = xmlControl.GetAttribute("Name")
                    objSection.Controls.Add(objControl)
                Next
                Sections.Add(objSection.Name, objSection)
            Next
        End Sub

        ''' <summary>
        ''' Fetches the records until EOF. A group breaks when its header's field differs from the last
        ''' record's, and breaks the groups inside it too: their footers print (inner first), a header
        ''' with NewPage Before starts a page, the headers print, then the Detail.
        ''' </summary>
        Public Sub Run()
            Dim lstHeaders = Sections.Values.OfType(Of GroupHeader)().ToList()
            Dim lstFooters = Sections.Values.OfType(Of GroupFooter)().Reverse().ToList()
            Dim objLast(lstHeaders.Count - 1) As Object
            Dim lstPage As List(Of String) = Nothing
            Dim e As New FetchEventArgs

            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            Do
                RaiseEvent FetchData(Me, e)
                If e.EOF Then Exit Do
                Dim intBreak As Integer = lstHeaders.Count
                For intI As Integer = lstHeaders.Count - 1 To 0 Step -1
                    Dim objValue = Fields(lstHeaders(intI).DataField).Value
                    If lstPage Is Nothing OrElse Not Object.Equals(objValue, objLast(intI)) Then intBreak = intI
                    objLast(intI) = objValue
                Next
                If lstPage IsNot Nothing Then subPrintFooters(lstFooters, intBreak, lstPage)
                ' A page starts only at the first record and at a NewPage Before header. Unlike
                ' ActiveReports, this stub never breaks a page because it is full, since its
                ' sections have no height.
                If lstPage Is Nothing OrElse lstHeaders.Skip(intBreak).Any(Function(h) h.NewPage = NewPage.Before) Then
                    If lstPage IsNot Nothing Then subPrintSection(Of PageFooter)(lstPage)
                    lstPage = New List(Of String)
                    Document.Pages.Add(lstPage)
                    subPrintSection(Of PageHeader)(lstPage)
                End If
                For intI As Integer = intBreak To lstHeaders.Count - 1
                    lstHeaders(intI).subPrint(Fields, lstPage)
                Next
                subPrintSection(Of Detail)(lstPage)
            Loop
            If lstPage IsNot Nothing Then
                subPrintFooters(lstFooters, 0, lstPage)
                subPrintSection(Of PageFooter)(lstPage)
            End If
        End Sub

        Private Sub subPrintFooters(ByVal lstFooters As List(Of GroupFooter), ByVal intBreak As Integer, ByVal lstPage As List(Of String))
            For intI As Integer = lstFooters.Count - 1 To intBreak Step -1
                lstFooters(intI).subPrint(Fields, lstPage)
            Next
        End Sub

        Private Sub subPrintSection(Of T As Section)(ByVal lstPage As List(Of String))
            For Each objSection In Sections.Values.OfType(Of T)()
                objSection.subPrint(Fields, lstPage)
            Next
        End Sub
    End Class
End Namespace
