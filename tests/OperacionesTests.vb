Public Class OperacionesTests

    <Fact>
    Public Sub TratarEmpresaLeeLaEmpresa()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosEmpresa
        Assert.Equal("OK", nomina.TratarEmpresa(Operacion.Leer, 2, datos))
        Assert.Equal("A87654321", Trim(New String(datos.Nifemp)))
        Assert.Equal("DISTRIBUCIONES NORTE SA", Trim(New String(datos.Nomemp)))
    End Sub

End Class
