' Stand-in for DevExpress XtraReports, a commercial report renderer that no registry here serves:
' only the members this project calls, with a plain-text export in place of layout and rendering.
Namespace UI
    Public Class XRControl
        Public Property Text As String = ""
        Public ReadOnly Property DataBindings As New XRBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRRichText
        Inherits XRControl

        ' Keeps the file's plain text: paragraph marks become line breaks, other control words go.
        Public Sub LoadFile(path As String)
            Dim rtf = File.ReadAllText(path).Replace(vbCr, "").Replace(vbLf, "")
            Text = Regex.Replace(Regex.Replace(rtf, "\\par\b ?", vbNewLine), "\\[a-z]+-?\d* ?|[{}]", "").Trim
        End Sub
    End Class

    ''' <summary>The data members ("Table.Column") that a control's properties are bound to.</summary>
    Public Class XRBindingCollection
        Inherits List(Of String)

        Public Overloads Sub Add(propertyName As String, dataSource As Object, dataMember As String)
            Add(dataMember)
        End Sub
    End Class

    Public Class Band
        Public ReadOnly Property Controls As New List(Of XRControl)
    End Class

    Public Class ReportHeaderBand
        Inherits Band
    End Class

    Public Class DetailBand
        Inherits Band
    End Class

    Public Class ReportFooterBand
        Inherits Band
    End Class

    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Bands As New List(Of Band)

        ''' <summary>
        ''' Writes every control's text band by band; the detail band gives one line per row of the
        ''' DataMember table, with the values of the columns its controls are bound to.
        ''' </summary>
        Public Sub ExportToText(stream As Stream)
            Dim writer As New StreamWriter(stream)
            For Each band In Bands
                If TypeOf band Is DetailBand Then
                    Dim columns = band.Controls.SelectMany(Function(c) c.DataBindings).Select(Function(m) m.Substring(m.LastIndexOf("."c) + 1)).ToArray()
                    For Each row As DataRow In CType(DataSource, DataSet).Tables(DataMember).Rows
                        writer.WriteLine(String.Join(" | ", columns.Select(Function(c) row(c).ToString)))
                    Next
                Else
                    For Each control In band.Controls
                        writer.WriteLine(control.Text)
                    Next
                End If
            Next
            writer.Flush()
        End Sub
    End Class
End Namespace
