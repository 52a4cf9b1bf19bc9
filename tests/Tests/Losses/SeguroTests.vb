Imports WELTEZO.Seguro

Public Class SeguroTests
    <Fact>
    Public Sub ValidaCoherencia_Good_And_Bad_Conditions()
        ' Sound conditions give an empty list of messages.
        Assert.Empty(New CondicionesDeSeguro(1000, 800, 10, 20, 50, False).ValidaCoherencia())
        Dim malas = New CondicionesDeSeguro(-5, 800, 150, 20, 50, False).ValidaCoherencia()
        ' Both faults are reported, the insurable value first, then the deductible.
        Assert.Equal(New Object() {"El valor asegurable es menor que cero y se fija a cero.", "El deducible no puede ser mayor del 100%."}, malas.ToArray())
    End Sub

    <Fact>
    Public Sub CabezaPoliza_Layers_Valida_And_BrutaANeta()
        Dim pol As New CabezaPoliza(TiposPoliza.Agrupadas, "P1", True)
        Dim c1, c2, c3 As Capa
        c1.Llena(100, 50, 20, 0)
        c2.Llena(300, 0, 50, 0)
        pol.AgregaCapa(c1)
        pol.AgregaCapa(c2)
        Assert.Equal(2, pol.NumCapas)
        Assert.Empty(pol.Valida())
        ' 200 falls in layer 2: 100 of layer 1 and 100 of layer 2 split by each party's share.
        Assert.Equal(70, pol.BrutaANeta(200, QuienPaga.Asegurador), 9)
        Assert.Equal(40, pol.BrutaANeta(200, QuienPaga.Cliente), 9)
        Assert.Equal(90, pol.BrutaANeta(200, QuienPaga.ReAsegurador), 9)
        Assert.Equal(40, pol.BrutaANeta(200, QuienPaga.Entidad), 9)
        ' At 500, layer 2 is full at 300: 20 % of 100 plus 50 % of 200 = 120. The insurer pays
        ' nothing above 300.
        Assert.Equal(120, pol.BrutaANeta(500, QuienPaga.Asegurador), 9)
        c3.Llena(250, 0, 0, 0)
        pol.AgregaCapa(c3)
        ' Limits must rise from layer to layer, so 250 after 300 gives one message naming layers 3
        ' and 2.
        Assert.Equal(New Object() {"El límite de la capa 3 es menor o igual que el límite de la capa 2 en la póliza"}, pol.Valida().ToArray())
    End Sub

    <Fact>
    Public Sub CabezaPoliza_Binary_RoundTrip()
        Dim pol As New CabezaPoliza(TiposPoliza.Generica, "Clave-7", True)
        Dim c As Capa
        c.Llena(400, 30, 10, 2.5)
        pol.AgregaCapa(c)
        pol.AgregaEdificio(5, 1000)
        pol.AgregaEdificio(6, 500)
        pol.SetFechas(New Date(2020, 1, 31), New Date(2021, 12, 1))
        Dim ms As New MemoryStream()
        pol.EscribeBinario(New BinaryWriter(ms))
        ms.Position = 0
        ' The reader must stop exactly at the end of what was written.
        Dim leida = CabezaPoliza.LeeBinario(New BinaryReader(ms))
        Assert.Equal(ms.Length, ms.Position)
        Assert.Equal(TiposPoliza.Generica, leida.Tipo)
        Assert.Equal("Clave-7", leida.Clave)
        Assert.True(leida.EsCumulo)
        Assert.Equal(5, leida.EdificioInicial)
        Assert.Equal(2, leida.Numedificios)
        ' The policy's insurable value is the sum over its buildings: 1000 + 500.
        Assert.Equal(1500, leida.ValorAsegurablePoliza)
        Assert.Equal(New Date(2020, 1, 31), leida.FechInicio)
        Assert.Equal(New Date(2021, 12, 1), leida.FechaFin)
        Assert.Equal(1, leida.NumCapas)
        ' Layers are numbered from 1, and the read layer must equal the written one.
        Assert.Equal(c, leida.Capas(1))
    End Sub
End Class
