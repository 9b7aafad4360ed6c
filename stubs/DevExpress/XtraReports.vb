' Stand-in for the DevExpress XtraReports 8.2 report library: only the members this project
' uses, and ExportToText, a plain-text rendering that fills the data bindings and raises the
' controls' BeforePrint and AfterPrint events in print order. No layout, fonts, borders or pages.
Imports DevExpress.XtraPrinting

Namespace XtraReports.UI
    Public Enum VerticalAnchorStyles
        None
        Bottom
    End Enum

    Public Class StylePriority
        Public Property UseBackColor As Boolean
        Public Property UseBorderColor As Boolean
        Public Property UseBorders As Boolean
        Public Property UseFont As Boolean
        Public Property UseTextAlignment As Boolean
    End Class

    ''' <summary>Bound property name to its data member, such as "Text" to "Products.QuantityPB".</summary>
    Public Class XRBindingCollection
        Inherits Dictionary(Of String, String)

        Public Overloads Sub Add(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String)
            Add(propertyName, dataMember)
        End Sub
    End Class

    Public Class XRControl
        Inherits Component
        Implements ISupportInitialize

        Public Property Name As String
        Public Property Text As String = ""
        Public Property Location As Point
        Public Property Size As Size
        Public Property Font As Font
        Public Property Borders As BorderSide
        Public Property BorderColor As Color
        Public Property BackColor As Color
        Public Property Padding As PaddingInfo
        Public Property TextAlignment As TextAlignment
        Public Property CanGrow As Boolean = True
        Public Property Multiline As Boolean
        Public Property AnchorVertical As VerticalAnchorStyles
        Public ReadOnly Property StylePriority As New StylePriority
        Public ReadOnly Property Controls As New List(Of XRControl)
        Public ReadOnly Property DataBindings As New XRBindingCollection

        Public Event BeforePrint As PrintEventHandler
        Public Event AfterPrint As EventHandler

        ''' <summary>Fills the bound properties from the row (the column after the last dot), then raises BeforePrint.</summary>
        Friend Sub BeginPrint(ByVal row As DataRow)
            If row IsNot Nothing Then
                For Each binding In DataBindings
                    CallByName(Me, binding.Key, CallType.Let, Convert.ToString(row(binding.Value.Substring(binding.Value.LastIndexOf("."c) + 1))))
                Next
            End If
            RaiseEvent BeforePrint(Me, New PrintEventArgs())
        End Sub

        ''' <summary>Prints the controls this one holds, then raises AfterPrint.</summary>
        Friend Sub EndPrint(ByVal writer As TextWriter, ByVal row As DataRow)
            For Each control In Controls
                control.Print(writer, row)
            Next
            RaiseEvent AfterPrint(Me, EventArgs.Empty)
        End Sub

        Friend Sub Print(ByVal writer As TextWriter, ByVal row As DataRow)
            BeginPrint(row)
            WriteContent(writer, row)
            EndPrint(writer, row)
        End Sub

        Friend Overridable Sub WriteContent(ByVal writer As TextWriter, ByVal row As DataRow)
            If Text <> "" Then writer.WriteLine(Text)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    ''' <summary>Prints its cells' texts on one line.</summary>
    Public Class XRTableRow
        Inherits XRControl
        Public ReadOnly Property Cells As New List(Of XRTableCell)

        Friend Overrides Sub WriteContent(ByVal writer As TextWriter, ByVal row As DataRow)
            For Each cell In Cells
                cell.BeginPrint(row)
            Next
            writer.WriteLine(String.Join(" | ", Cells.Select(Function(cell) cell.Text)))
            For Each cell In Cells
                cell.EndPrint(writer, row)
            Next
        End Sub
    End Class

    Public Class XRTable
        Inherits XRControl
        Public ReadOnly Property Rows As New List(Of XRTableRow)

        Friend Overrides Sub WriteContent(ByVal writer As TextWriter, ByVal row As DataRow)
            For Each tableRow In Rows
                tableRow.Print(writer, row)
            Next
        End Sub
    End Class

    ''' <summary>Holds an RTF document and prints its plain text, one line a paragraph.</summary>
    Public Class XRRichText
        Inherits XRControl
        Public Property SerializableRtfString As String

        Public Sub LoadFile(ByVal path As String)
            SerializableRtfString = File.ReadAllText(path)
        End Sub

        Friend Overrides Sub WriteContent(ByVal writer As TextWriter, ByVal row As DataRow)
            Dim html As New XDocument()
            Using htmlWriter = html.CreateWriter()
                RtfPipe.Rtf.ToHtml(SerializableRtfString, htmlWriter, Nothing)
            End Using
            For Each paragraph In html.Descendants("p")
                writer.WriteLine(paragraph.Value)
            Next
        End Sub
    End Class

    Public Class Band
        Inherits XRControl
        Public Property Height As Integer
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class PageHeaderBand
        Inherits Band
    End Class

    Public Class PageFooterBand
        Inherits Band
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class GroupHeaderBand
        Inherits Band
    End Class

    Public Class GroupFooterBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XtraReport
        Inherits XRControl

        Public ReadOnly Property Bands As New List(Of Band)
        Public Property Margins As Margins
        Public Property PageHeight As Integer
        Public Property PageWidth As Integer
        Public Property PaperKind As PaperKind
        Public Property Version As String
        Public Property DataSource As Object
        Public Property DataMember As String

        ''' <summary>
        ''' Writes the report as UTF-8 text: the bands in print order, the detail band once for every
        ''' row of the DataSource's DataMember table.
        ''' </summary>
        Public Sub ExportToText(ByVal stream As Stream)
            Dim printOrder As Type() = {GetType(ReportHeaderBand), GetType(PageHeaderBand), GetType(GroupHeaderBand), GetType(DetailBand), GetType(GroupFooterBand), GetType(ReportFooterBand), GetType(PageFooterBand)}
            Using writer As New StreamWriter(stream, New Text.UTF8Encoding(False), 4096, True)
                For Each bandType In printOrder
                    For Each band In Bands.Where(Function(b) b.GetType() Is bandType)
                        If bandType Is GetType(DetailBand) Then
                            For Each row As DataRow In CType(DataSource, DataSet).Tables(DataMember).Rows
                                band.Print(writer, row)
                            Next
                        Else
                            band.Print(writer, Nothing)
                        End If
                    Next
                Next
            End Using
        End Sub
    End Class
End Namespace
