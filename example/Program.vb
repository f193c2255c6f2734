Imports DAL.Lanvevio
Imports Entities

Module Program
    Sub Main()
        Dim dal As New ProdutoDAL()
        Dim caneta As New Produto With {.nome = "Caneta", .preco = 2.5D}
        Dim caderno As New Produto With {.nome = "Caderno", .preco = 15.9D}

        ' Both products are included before the first listing, so it shows them together; their
        ' ids come from the database, since Produto marks id as generated.
        dal.incluirProduto(caneta)
        dal.incluirProduto(caderno)
        Mostrar("exibirProdutos", dal.exibirProdutos())

        caneta.nome = "Caneta azul"
        caneta.preco = 3.2D
        ' caneta is changed in place and passed back still carrying the id it had after inclusion.
        dal.atualizarProduto(caneta)
        Mostrar("localizarProduto(" & caneta.id & ")", dal.localizarProduto(caneta.id))

        dal.excluirProduto(caderno)
        Mostrar("exibirProdutos", dal.exibirProdutos())
    End Sub

    ''' <summary>
    ''' Prints a header line, then one indented line per product with id, name and price; an empty
    ''' list prints only the header.
    ''' </summary>
    Private Sub Mostrar(titulo As String, produtos As List(Of Produto))
        Console.WriteLine(titulo & ":")
        For Each p In produtos
            Console.WriteLine("  " & p.id & "  " & p.nome & "  " & p.preco)
        Next
    End Sub
End Module
