Public Class ConectarTests

    <Fact>
    Public Sub ConectarRechazaCaminoVacioOInexistente()
        Dim nomina As New Nomina()
        Assert.Equal("El camino de la aplicación A3Nom no se ha especificado",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar("")).Message)
        Assert.Equal("El camino de la aplicación A3Nom especificado no existe",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar("/no/existe/")).Message)
    End Sub

    <Fact>
    Public Sub OperacionSinConectarSeRechaza()
        Dim datos As New DatosEmpresa
        Assert.Equal("El módulo de Enlace no está activado",
                     Assert.Throws(Of Exception)(Function() New Nomina().TratarEmpresa(Operacion.Leer, 1, datos)).Message)
    End Sub

    <Fact>
    Public Sub ConectarRechazaSinLicencia()
        Dim camino As String = Instalacion.Copiar()
        Assert.Equal("El módulo de Enlace no está activado",
                     Assert.Throws(Of Exception)(Function() New Nomina().Conectar(camino)).Message)
        File.WriteAllText(camino & "STASTART.INI", "")
        Assert.Equal("Error inicializando el enlace con a3nom (NINICIALIZAPRELINE)",
                     Assert.Throws(Of Exception)(Function() New Nomina().Conectar(camino)).Message)
    End Sub

End Class
