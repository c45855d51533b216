' Each job of the window, clicked as a user would, against the PostgreSQL database of App.config.
Public Class Form1Tests
    Implements IDisposable

    ' In the test host, Windows Forms under Mono now and then fails to open the X display just
    ' after libgdiplus opened and closed one; a connection held from the start avoids that.
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (name As IntPtr) As IntPtr
    Private Shared ReadOnly heldDisplay As IntPtr = XOpenDisplay(IntPtr.Zero)

    Private ReadOnly form As New Form1()

    Public Sub New()
        ' An empty database, as on a first start: the next click creates the tables again.
        Using db As New HotelContext
            db.Database.ExecuteSqlCommand("DROP TABLE IF EXISTS ""Hotels"", ""__MigrationHistory""")
            db.Database.Initialize(force:=True)
        End Using
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Shared Function StoredHotels() As Integer
        Using db As New HotelContext
            Return db.Hoteis.Count()
        End Using
    End Function

    <Fact>
    Public Sub CriarDadosStoresFiveHotelsEachClick()
        form.btnCriarDados.PerformClick()
        Assert.Equal(5, StoredHotels())
        form.btnCriarDados.PerformClick()
        Assert.Equal(10, StoredHotels())
    End Sub

    <Fact>
    Public Sub ExibirDadosListsTheStoredHotels()
        form.btnCriarDados.PerformClick()
        form.btnExibirDados.PerformClick()
        Assert.Equal(5, form.lsbDados.Items.Count)
        Assert.Contains("Hotel Arpoador - Salvador - SRID=4326;POINT (-12.983148 -38.521729)", form.lsbDados.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub LocalizarShowsTheNearestHotel()
        form.txtLocalizacao.Text = "-43.2 -22.9"
        form.btnLocalizar.PerformClick()
        Assert.Equal("Nenhum hotel cadastrado.", form.lblResposta.Text)

        form.btnCriarDados.PerformClick()
        form.btnLocalizar.PerformClick()
        Assert.Contains("Hotel Nosso Cantinho" & vbNewLine & "Rio de Janeiro" & vbNewLine & "Lat: -43.24585--22.897683", form.lblResposta.Text)
    End Sub

    <Fact>
    Public Sub SairClosesTheWindow()
        form.btnSair.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub LaterStartFindsTheStoredModelCompatible()
        form.btnCriarDados.PerformClick()
        Using db As New HotelContext
            Assert.True(db.Database.CompatibleWithModel(True))
        End Using
    End Sub
End Class
