' Stand-in for Excel's automation interface (there is no COM here): it opens workbooks that exist
' and, made visible, prints the path of each. Not Excel.

Namespace Global.Microsoft.Office.Interop.Excel
    Public Class Application
        Public ReadOnly Workbooks As New Workbooks

        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                If value Then Workbooks.ForEach(Sub(b) Console.WriteLine("Excel shows " & b.FullName))
            End Set
        End Property
    End Class

    Public Class Workbooks
        Inherits List(Of Workbook)

        Public Function Open(fileName As String) As Workbook
            If Not System.IO.File.Exists(fileName) Then Throw New System.IO.FileNotFoundException("Excel cannot find " & fileName, fileName)
            Add(New Workbook With {.FullName = fileName})
            Return Last()
        End Function
    End Class

    Public Class Workbook
        Public FullName As String

        Public ReadOnly Property Worksheets(index As Integer) As Worksheet
            Get
                Return New Worksheet
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public ReadOnly Cells As New Range
    End Class

    ''' <summary>Only for display: fitting changes nothing in the file.</summary>
    Public Class Range
        Public ReadOnly Property EntireColumn As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property EntireRow As Range
            Get
                Return Me
            End Get
        End Property

        Public Sub AutoFit()
        End Sub
    End Class
End Namespace
