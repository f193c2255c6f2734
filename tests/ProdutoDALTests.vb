Imports DAL.Lanvevio
Imports Entities
Imports Xunit

Public Class ProdutoDALTests
    ''' <summary>
    ''' xUnit creates a new instance per test, so each test gets its own ProdutoDAL.
    ''' </summary>
    Private ReadOnly dal As New ProdutoDAL()

    ''' <summary>
    ''' Returns the object given to incluirProduto, so callers read the id the inclusion left on it.
    ''' </summary>
    Private Function Incluir(nome As String, preco As Decimal) As Produto
        Dim p As New Produto With {.nome = nome, .preco = preco}
        dal.incluirProduto(p)
        Return p
    End Function

    <Fact>
    Public Sub IncluirGravaOProdutoQueExibirLista()
        Dim p = Incluir("Lapis", 1.25D)

        ' Single fails unless exactly one listed product has that id.
        Dim lido = dal.exibirProdutos().Single(Function(x) x.id = p.id)
        Assert.Equal("Lapis", lido.nome)
        Assert.Equal(1.25D, lido.preco)
    End Sub

    <Fact>
    Public Sub AtualizarGravaNomeEPrecoQueLocalizarLe()
        Dim p = Incluir("Borracha", 2D)

        ' A fresh object sharing only the id is passed, so the update must match the stored row by
        ' id.
        dal.atualizarProduto(New Produto With {.id = p.id, .nome = "Borracha branca", .preco = 2.75D})

        Dim lido = dal.localizarProduto(p.id).Single()
        Assert.Equal("Borracha branca", lido.nome)
        Assert.Equal(2.75D, lido.preco)
    End Sub

    <Fact>
    Public Sub ExcluirApagaOProdutoELocalizarNaoOAcha()
        Dim p = Incluir("Regua", 4.5D)

        dal.excluirProduto(p)

        Assert.Empty(dal.localizarProduto(p.id))
    End Sub

    <Fact>
    Public Sub AtualizarOuExcluirIdAusenteLanca()
        ' The test treats -1 as an id that no row has.
        Dim ausente As New Produto With {.id = -1, .nome = "Nenhum", .preco = 1D}

        Assert.Throws(Of InvalidOperationException)(Sub() dal.atualizarProduto(ausente))
        Assert.Throws(Of InvalidOperationException)(Sub() dal.excluirProduto(ausente))
    End Sub
End Class
