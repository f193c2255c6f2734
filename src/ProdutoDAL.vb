' Reads and writes Produto rows through a CadastroDataContext that each method creates and
' disposes on its own. Because of that, updates and deletes first reload the row by id before
' calling SubmitChanges.
Imports Entities

Public Class ProdutoDAL
    Public Function exibirProdutos() As List(Of Produto)
        Using ctx As New CadastroDataContext
            ' ToList runs the query here, while the context is still open.
            Return (From p In ctx.Produtos Select p).ToList
        End Using
    End Function

    Public Sub incluirProduto(ByVal p As Produto)
        Using ctx As New CadastroDataContext
            ' Adiciona o produto e salva as alteracoes
            ctx.Produtos.InsertOnSubmit(p)
            ctx.SubmitChanges()
        End Using
    End Sub

    Public Sub atualizarProduto(ByVal p As Produto)
        Using ctx As New CadastroDataContext
            ' Seleciona o produto e atualiza
            Dim atualizaprod = (From prd In ctx.Produtos _
                                Where prd.id = p.id _
                                Select prd).Single

            ' Only nome and preco are copied. The Single above throws if no row has p.id.
            atualizaprod.nome = p.nome
            atualizaprod.preco = p.preco

            ctx.SubmitChanges()
        End Using
    End Sub
    
    Public Sub excluirProduto(ByVal p As Produto)
        Using ctx As New CadastroDataContext
            ' The row is reloaded by id so the delete is tracked by this context. Single throws if
            ' the row is absent.
            Dim produto = (From prd In ctx.Produtos Where prd.id = p.id Select prd).Single
            ctx.Produtos.DeleteOnSubmit(produto)
            ctx.SubmitChanges()
        End Using
    End Sub

    Public Function localizarProduto(ByVal codigo As Integer) As List(Of Produto)
        Using ctx As New CadastroDataContext()
            ' ToList reads the results before the context is disposed.
            Return ctx.selecionaProdutoPorID(codigo).ToList()
        End Using
    End Function

End Class
