''' <summary>
''' The three query parts of a custom report's dynamic attributes: the columns, their table and
''' the join column.
''' </summary>
Public Class Triple(Of TField, TTable, TWhere)
    Private m_DynamicField As TField
    Private m_DynamicTable As TTable
    Private m_DynamicWhere As TWhere

    Public Sub New(ByVal DynamicField As TField, ByVal DynamicTable As TTable, ByVal DynamicWhere As TWhere)
        m_DynamicField = DynamicField
        m_DynamicTable = DynamicTable
        m_DynamicWhere = DynamicWhere
    End Sub

    Public ReadOnly Property DynamicField() As TField
        Get
            Return m_DynamicField
        End Get
    End Property

    Public ReadOnly Property DynamicTable() As TTable
        Get
            Return m_DynamicTable
        End Get
    End Property

    Public ReadOnly Property DynamicWhere() As TWhere
        Get
            Return m_DynamicWhere
        End Get
    End Property
End Class
