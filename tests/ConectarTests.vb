Public Class ConectarTests

    <Fact>
    Public Sub ConectarRechazaCaminoVacioOInexistente()
        Dim nomina As New Nomina()
        Assert.Equal("El camino de la aplicación A3Nom no se ha especificado",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar("")).Message)
        Assert.Equal("El camino de la aplicación A3Nom no se ha especificado",
                     Assert.Throws(Of Exception)(Function() nomina.Conectar(String.Copy(""))).Message)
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

    <Fact>
    Public Sub ElCaminoDeTablasSaleDeTPARAGENSoDeTPARAGEN()
        Dim camino As String = Instalacion.Copiar()
        Dim caminoTablas As FieldInfo = GetType(Nomina).GetField("_caminoTablas", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim nomina As Nomina = Instalacion.Conectada(camino)
        Assert.Equal(camino & "TABLAS", caminoTablas.GetValue(nomina))
        File.WriteAllText(camino & "TPARAGENS.DAT", "    OTRAS")
        nomina = Instalacion.Conectada(camino)
        Assert.Equal(camino & "OTRAS", caminoTablas.GetValue(nomina))
        File.WriteAllText(camino & "TPARAGENS.DAT", Space(44))
        nomina = Instalacion.Conectada(camino)
        Assert.Equal(camino, caminoTablas.GetValue(nomina))
    End Sub

    <Fact>
    Public Sub ConectarSinTPARAGENNiA3ENVVARS()
        Dim camino As String = Instalacion.Copiar()
        File.Delete(camino & "A3ENVVARS.DLL")
        Assert.Equal("No se a podido cargar configuración componentes", New Nomina().Conectar(camino))
        File.Delete(camino & "TPARAGEN.DAT")
        Assert.Equal("No se ha podido leer el fichero TPARAGEN.DAT",
                     Assert.Throws(Of Exception)(Function() New Nomina().Conectar(camino)).Message)
    End Sub

    <Fact>
    Public Sub DesconectarRechazaLasOperaciones()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosEmpresa
        nomina.Desconectar()
        Assert.Equal("El módulo de Enlace no está activado",
                     Assert.Throws(Of Exception)(Function() nomina.TratarEmpresa(Operacion.Leer, 1, datos)).Message)
    End Sub

    <Fact>
    Public Sub HayLogEscribeElLogConLosResultados()
        Dim camino As String = Instalacion.Copiar()
        File.WriteAllText(camino & "HayLog", "")
        Environment.CurrentDirectory = camino
        Dim nomina As Nomina = Instalacion.Conectada(camino)
        Dim datos As New DatosEmpresa
        nomina.TratarEmpresa(Operacion.Leer, 1, datos)
        Assert.Contains("Resultado PNTRATAEMPRESA: OK", File.ReadAllText(camino & "ServiciosV5.log"))
    End Sub

End Class
