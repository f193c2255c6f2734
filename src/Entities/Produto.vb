Imports System.Data.Linq.Mapping

Namespace Global.Entities
    <Table(Name:="Produtos")>
    Public Class Produto
        ''' <summary>
        ''' LINQ to SQL leaves id out of inserts and reads the generated value back into the object.
        ''' </summary>
        <Column(IsPrimaryKey:=True, IsDbGenerated:=True)>
        Public Property id As Integer

        <Column()>
        Public Property nome As String

        <Column()>
        Public Property preco As Decimal
    End Class
End Namespace
