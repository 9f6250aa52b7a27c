' Stand-in for the host program's report builder, over NPOI. Not the real host.
Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

Namespace XLS
    Public Class Book
        Private ReadOnly Workbook As HSSFWorkbook

        Public Sub New(template As String)
            Using file = System.IO.File.OpenRead(template)
                Workbook = New HSSFWorkbook(file)
            End Using
        End Sub

        ''' <summary>
        ''' The first cell names a table as &lt;name&gt; and is cleared. The first row holding [column]
        ''' cells is written once per row that table shows, going down.
        ''' </summary>
        Public Sub Build()
            Dim sheet = Workbook.GetSheetAt(0)
            Dim first = sheet.GetRow(0).GetCell(0)
            Dim table = GlobalProperties.Tables(first.StringCellValue.Trim("<"c, ">"c))
            first.SetCellValue("")
            For i = 1 To sheet.LastRowNum
                Dim fields = If(sheet.GetRow(i)?.Cells, New List(Of ICell)).Where(Function(c) c.CellType = CellType.String AndAlso c.StringCellValue.StartsWith("[")).ToDictionary(Function(c) c.ColumnIndex, Function(c) c.StringCellValue.Trim("["c, "]"c))
                If fields.Count = 0 Then Continue For
                For Each field In fields
                    sheet.GetRow(i).GetCell(field.Key).SetCellValue("")
                Next
                Dim rows = table.Rows()
                For n = 0 To rows.Count - 1
                    Dim sheetRow = If(sheet.GetRow(i + n), sheet.CreateRow(i + n))
                    For Each field In fields
                        Dim value = rows(n)(field.Value)
                        Dim cell = If(sheetRow.GetCell(field.Key), sheetRow.CreateCell(field.Key))
                        If TypeOf value Is Date OrElse TypeOf value Is String OrElse value Is Nothing Then cell.SetCellValue(Host.Shown(value)) Else cell.SetCellValue(CDbl(value))
                    Next
                Next
                Exit For
            Next
        End Sub

        Public Sub Save(path As String)
            Using file = System.IO.File.Create(path)
                Workbook.Write(file)
            End Using
        End Sub
    End Class
End Namespace
