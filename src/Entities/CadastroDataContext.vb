Imports System.Configuration
Imports System.Data.Common
Imports System.Data.Linq
Imports System.Data.Linq.Mapping
Imports System.Reflection

Namespace Global.Entities
    ''' <summary>
    ''' The mapping is read from the attributes on this class and on Produto, through the
    ''' AttributeMappingSource passed to the base constructor.
    ''' </summary>
    <Database(Name:="Cadastro")>
    Public Class CadastroDataContext
        Inherits DataContext

        ' The connection comes from the "Cadastro" entry of the program's connectionStrings,
        ' through the provider that its providerName registers.
        Public Sub New()
            MyBase.New(CriarConexao(), New AttributeMappingSource())
        End Sub

        Private Shared Function CriarConexao() As DbConnection
            ' With no "Cadastro" entry this is Nothing, and the next line fails before any
            ' connection is made.
            Dim config = ConfigurationManager.ConnectionStrings("Cadastro")
            ' GetFactory throws ArgumentException when providerName names no registered provider.
            Dim conexao = DbProviderFactories.GetFactory(config.ProviderName).CreateConnection()
            conexao.ConnectionString = config.ConnectionString
            Return conexao
        End Function

        Public ReadOnly Property Produtos As Table(Of Produto)
            Get
                ' LINQ queries on the returned table are translated to SQL against the Produtos
                ' table.
                Return GetTable(Of Produto)()
            End Get
        End Property

        ''' <summary>
        ''' ExecuteMethodCall reads this attribute through the MethodInfo, calls the stored
        ''' procedure with codigo and maps its rows to Produto.
        ''' </summary>
        <[Function](Name:="selecionaProdutoPorID")>
        Public Function selecionaProdutoPorID(ByVal codigo As Integer) As ISingleResult(Of Produto)
            Dim resultado = ExecuteMethodCall(Me, CType(MethodInfo.GetCurrentMethod(), MethodInfo), codigo)
            Return CType(resultado.ReturnValue, ISingleResult(Of Produto))
        End Function
    End Class
End Namespace
