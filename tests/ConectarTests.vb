Public Class ConectarTests

    <Fact>
    Public Sub ConectarRechazaCaminoVacioOInexistente()
        Dim nomina As New ServiciosV5.Nomina()
        Assert.Equal("El camino de la aplicación A3Nom no se ha especificado",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar("")).Message)
        Assert.Equal("El camino de la aplicación A3Nom especificado no existe",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar("/no/existe/")).Message)
    End Sub

    <Fact>
    Public Sub OperacionSinConectarSeRechaza()
        Dim datos As New ServiciosV5.Nomina.DatosEmpresa
        Assert.Equal("El módulo de Enlace no está activado",
                     Assert.Throws(Of Exception)(Function() New ServiciosV5.Nomina().TratarEmpresa(ServiciosV5.Nomina.Operacion.Leer, 1, datos)).Message)
    End Sub

End Class
