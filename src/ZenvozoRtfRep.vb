' Builds, on first access, one shared MigraDoc table with border width 1, centred rows and two
' columns: a shaded 5.5cm column and a centred 11.5cm column.
Imports MigraDoc.DocumentObjectModel
Imports MigraDoc.DocumentObjectModel.Styles
Imports MigraDoc.DocumentObjectModel.Tables

Public NotInheritable Class ZenvozoRtfRep
    '
    Public Shared lightGray As Color = Color.FromRgb(242, 242, 242)
    '
    Private Shared _table2 As Table
    '
    Public Shared ReadOnly Property Table2 As Table
        Get
            ' Every caller gets the same Table instance, so rows added by one caller stay visible
            ' to the next.
            If (_table2 Is Nothing) Then InitializeTable2()
            Return _table2
        End Get
    End Property
    '
    Private Shared Sub InitializeTable2()
        Dim column As Column
        _table2 = New Table
        _table2.Borders.Width = 1
        _table2.Rows.VerticalAlignment = VerticalAlignment.Center
        column = _table2.AddColumn("5.5cm")
        column.Shading.Color = lightGray
        column = _table2.AddColumn("11.5cm")
        column.Format.Alignment = ParagraphAlignment.Center
    End Sub
    '
End Class
