' Windows form that seeds a database with five hotels at fixed geographic points, lists the stored
' hotels and finds the hotel nearest to a point the user types. Each handler opens its own
' HotelContext in a Using block, so no context or entity state carries over between clicks.
' Listing and searching only see rows already in the database, such as those the seeding button
' adds.
Imports System.Data.Entity.Spatial

Public Class Form1
    Private Sub btnCriarDados_Click(sender As Object, e As EventArgs) Handles btnCriarDados.Click
        CriarDados()
    End Sub
    Private Sub btnExibirDados_Click(sender As Object, e As EventArgs) Handles btnExibirDados.Click
        ExibirDados()
    End Sub
    Private Sub btnSair_Click(sender As Object, e As EventArgs) Handles btnSair.Click
        Me.Close()
    End Sub

    Private Sub CriarDados()

        'POINT(-12.983148 -38.521729)  ARPOADOR /BAHIA
        'POINT(-23.926013 -46.300049)  GUARUJÁ /SÂO PAULO
        'POINT(-22.897683 -43.24585)   RIO DE JANEIRO
        'POINT(-19.932041 -43.970948)  BELO HORIZONTE
        'POINT(-16.678293 -49.288331)  GOIÂNIA
        Using db As New EF5_SpatialData.HotelContext

            ' Each Add only queues an insert in the context; nothing reaches the database until
            ' SaveChanges.
            db.Hoteis.Add(New Hotel With {.Nome = "Hotel Arpoador", .Cidade = "Salvador", .Localizacao = System.Data.Entity.Spatial.DbGeography.FromText("POINT(-12.983148 -38.521729)")})
            db.Hoteis.Add(New Hotel With {.Nome = "Hotel Sereia do Mar", .Cidade = "Guaruja", .Localizacao = System.Data.Entity.Spatial.DbGeography.FromText("POINT(-23.926013 -46.300049)")})
            db.Hoteis.Add(New Hotel With {.Nome = "Hotel Nosso Cantinho", .Cidade = "Rio de Janeiro", .Localizacao = System.Data.Entity.Spatial.DbGeography.FromText("POINT(-22.897683 -43.24585)")})
            db.Hoteis.Add(New Hotel With {.Nome = "Hotel Candeias", .Cidade = "Belo Horizonte", .Localizacao = System.Data.Entity.Spatial.DbGeography.FromText("POINT(-19.932041 -43.970948)")})
            db.Hoteis.Add(New Hotel With {.Nome = "Hotel America", .Cidade = "Goiânia", .Localizacao = System.Data.Entity.Spatial.DbGeography.FromText("POINT(-16.678293 -49.288331)")})

            ' Writes all five queued hotels in one call; clicking again adds five more rows, since
            ' nothing checks for existing names.
            db.SaveChanges()

        End Using

    End Sub

    Private Sub ExibirDados()
        Using db As New EF5_SpatialData.HotelContext
            ' The query runs only when the loop enumerates it, so the loop must stay inside the
            ' Using block while the context is alive.
            Dim itens = db.Hoteis.Select(Function(loc) loc)
            ' Clearing first keeps repeated clicks from appending a second copy of the list.
            lsbDados.Items.Clear()
            Dim l As Hotel
            For Each l In itens
                lsbDados.Items.Add(l.Nome + " - " + l.Cidade + " - " + l.Localizacao.ToString)
            Next
        End Using
    End Sub

    Private Sub btnLocalizar_Click(sender As Object, e As EventArgs) Handles btnLocalizar.Click
        Using db As New EF5_SpatialData.HotelContext
            ' The text box must hold two numbers separated by a space, e.g. "-22.9 -43.2" becomes
            ' "POINT(-22.9 -43.2)"; text that does not parse is not caught here.
            Dim locAtual As DbGeography = System.Data.Entity.Spatial.DbGeography.FromText("POINT(" + txtLocalizacao.Text + ")")

            ' Hotels are sorted by distance from the typed point and the first is taken;
            ' FirstOrDefault yields Nothing on an empty table.
            Dim mhotel As Hotel = db.Hoteis.OrderBy(Function(ht) ht.Localizacao.Distance(locAtual)).Select(Function(ht) ht).FirstOrDefault
            If mhotel Is Nothing Then
                lblResposta.Text = "Nenhum hotel cadastrado."
                Return
            End If
            lblResposta.Text = "O hotel mais perto desta localização é : " + vbNewLine + mhotel.Nome + vbNewLine + mhotel.Cidade + vbNewLine + "Lat: " + mhotel.Localizacao.Latitude.ToString + "-" + mhotel.Localizacao.Longitude.ToString
        End Using
    End Sub
End Class
