' Stand-in for the host program's data and grid API (over System.Data), with only the members
' that the project's code calls. Not the real host.

''' <summary>Looks its items up by their Name.</summary>
Public Class Named(Of T)
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, T)
    Protected Overrides Function GetKeyForItem(item As T) As String
        Return CObj(item).Name
    End Function
End Class

Public Class GlobalHandler
    Public ChangeEdit, DrawCell, AfterLoad, DoubleClick, DataColChanged As Boolean
End Class

Public Class DataTable
    Public ReadOnly Base As System.Data.DataTable
    Public ReadOnly GlobalHandler As New GlobalHandler

    Public Sub New(base As System.Data.DataTable)
        Me.Base = base
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Base.TableName
        End Get
    End Property

    Public Function Find(filter As String, sort As String, index As Integer) As DataRow
        Dim rows = Base.Select(filter, sort)
        Return If(index < rows.Length, New DataRow(rows(index)), Nothing)
    End Function

    ''' <summary>The distinct values of a column, joined by |.</summary>
    Public Function GetComboListString(col As String, filter As String, sort As String) As String
        Dim values = New System.Data.DataView(Base, filter, sort, DataViewRowState.CurrentRows).ToTable(True, col)
        Return String.Join("|", values.Rows.Cast(Of System.Data.DataRow).Select(Function(r) Host.Shown(r(0))))
    End Function
End Class

Public Class DataRow
    Public ReadOnly Base As System.Data.DataRow

    Public Sub New(base As System.Data.DataRow)
        Me.Base = base
    End Sub

    Default Public Property Item(name As String) As Object
        Get
            Return If(IsDBNull(Base(name)), Nothing, Base(name))
        End Get
        Set(value As Object)
            Base(name) = If(value, DBNull.Value)
        End Set
    End Property

    Public Function GetParentRow(name As String) As DataRow
        Dim relation = Base.Table.ParentRelations.Cast(Of DataRelation).First(Function(r) r.ParentTable.TableName = name)
        Return New DataRow(Base.GetParentRow(relation))
    End Function
End Class

Public Class DataCol
    Public ReadOnly Base As DataColumn

    Public Sub New(base As DataColumn)
        Me.Base = base
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return Base.ColumnName
        End Get
    End Property

    Public ReadOnly Property Expression As String
        Get
            Return Base.Expression
        End Get
    End Property

    Public ReadOnly Property AllowEdit As Boolean
        Get
            Return Not "false".Equals(Base.ExtendedProperties("AllowEdit"))
        End Get
    End Property
End Class

''' <summary>A grid over a data table. One under a parent shows the parent's current row's rows.</summary>
Public Class Table
    Public ReadOnly DataTable As DataTable
    Public Position As Integer
    Public View As String
    Private ReadOnly AllCols As New Named(Of Col)

    Public Sub New(data As DataTable)
        DataTable = data
        For Each c As DataColumn In data.Base.Columns
            AllCols.Add(New Col(New DataCol(c)))
        Next
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return DataTable.Name
        End Get
    End Property

    Private ReadOnly Property Relation As DataRelation
        Get
            Return DataTable.Base.ParentRelations.Cast(Of DataRelation).FirstOrDefault()
        End Get
    End Property

    Public Function Rows() As List(Of Row)
        Dim found = DataTable.Base.Select()
        If Relation IsNot Nothing Then
            Dim parent = GlobalProperties.Tables(Relation.ParentTable.TableName).Current
            found = If(parent Is Nothing, {}, parent.DataRow.Base.GetChildRows(Relation))
        End If
        Return found.Select(Function(r) New Row(New DataRow(r))).ToList()
    End Function

    Public ReadOnly Property Current As Row
        Get
            Dim shown = Rows()
            Return If(Position < shown.Count, shown(Position), Nothing)
        End Get
    End Property

    Public Function AddNew() As Row
        Dim added = DataTable.Base.Rows.Add()
        If Relation IsNot Nothing Then
            added.SetParentRow(GlobalProperties.Tables(Relation.ParentTable.TableName).Current.DataRow.Base, Relation)
        End If
        Position = Rows().FindIndex(Function(r) r.DataRow.Base Is added)
        Return Current
    End Function

    ''' <summary>The columns shown: all, or those of the view opened.</summary>
    Public ReadOnly Property Cols As Named(Of Col)
        Get
            If View Is Nothing Then Return AllCols
            Dim shown As New Named(Of Col)
            For Each column In View.Split(","c)
                shown.Add(AllCols(column))
            Next
            Return shown
        End Get
    End Property

    ''' <summary>A view is the table's extended property of that name: the columns it shows.</summary>
    Public Sub OpenView(name As String)
        If Not DataTable.Base.ExtendedProperties.ContainsKey(name) Then Throw New ArgumentException("no view " & name & " in " & Me.Name)
        View = DataTable.Base.ExtendedProperties(name)
    End Sub

    Public Sub SetHeaderCellBackColor(col As String, color As Color, row As Integer)
        AllCols(col).HeaderBackColor = color
    End Sub

    Public Sub SetHeaderCellForeColor(col As String, color As Color, row As Integer)
        AllCols(col).HeaderForeColor = color
    End Sub
End Class

Public Class Row
    Public ReadOnly DataRow As DataRow

    Public Sub New(data As DataRow)
        DataRow = data
    End Sub

    Default Public Property Item(name As String) As Object
        Get
            Return DataRow(name)
        End Get
        Set(value As Object)
            DataRow(name) = value
        End Set
    End Property

    Public Sub Delete()
        DataRow.Base.Delete()
    End Sub
End Class

Public Class Col
    Public ReadOnly DataCol As DataCol
    Public ComboList As String
    Public HeaderBackColor, HeaderForeColor As Color

    Public Sub New(data As DataCol)
        DataCol = data
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return DataCol.Name
        End Get
    End Property
End Class
