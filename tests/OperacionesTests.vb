Public Class OperacionesTests

    <Fact>
    Public Sub TratarEmpresaLeeYRecorreLasEmpresas()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosEmpresa
        Assert.Equal("OK", nomina.TratarEmpresa(Operacion.Leer, 2, datos))
        Assert.Equal("A87654321", Trim(New String(datos.Nifemp)))
        Assert.Equal("DISTRIBUCIONES NORTE SA", Trim(New String(datos.Nomemp)))
        Assert.Equal("OK", nomina.TratarEmpresa(Operacion.Siguiente, 2, datos))
        Assert.Equal("CONSTRUCCIONES SUR SL", Trim(New String(datos.Nomemp)))
        Assert.Equal("FL", nomina.TratarEmpresa(Operacion.Siguiente, 5, datos))
    End Sub

    <Fact>
    Public Sub TratarCentroDevuelveElCodigoDelSiguiente()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosCentro
        Dim centro As Integer = 1
        Assert.Equal("OK", nomina.TratarCentro(Operacion.Siguiente, 1, centro, datos))
        Assert.Equal(2, centro)
        Assert.Equal("ALMACEN", Trim(New String(datos.NomCt)))
    End Sub

    <Fact>
    Public Sub TratarTrabajadorNormalizaElCodigoYDa9DComoOK()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosTrabajador
        Dim trabajador As String = "2"
        Assert.Equal("OK", nomina.TratarTrabajador(Operacion.Leer, 1, 0, trabajador, datos))
        Assert.Equal("000002", trabajador)
        Assert.Equal("PEREZ RUIZ, LUIS", Trim(New String(datos.NombreTrabajador)))
        trabajador = "3"
        Assert.Equal("OK", nomina.TratarTrabajador(Operacion.Leer, 1, 0, trabajador, datos))
        Assert.Equal("20240630", New String(datos.FechaBaja))
    End Sub

    <Fact>
    Public Sub TratarTrabajadorXLeeLaClaveDePercepcion()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosTrabajadorX
        Assert.Equal("OK", nomina.TratarTrabajadorX(Operacion.Leer, 1, 0, "000002", datos))
        Assert.Equal("B", New String(datos.ClavePercepcion))
    End Sub

    <Fact>
    Public Sub TratarVidaLaboralDaLasEntradasEntreLasFechas()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New TVidaLaboral
        Assert.Equal("OK", nomina.TratarVidaLaboral(1, "1", #1/1/2021#, #12/31/2023#, datos))
        Assert.Equal("20220301CAMBIO DE CATEGORIA", Trim(New String(datos.VidaLaboral)))
    End Sub

    <Fact>
    Public Sub ObtenerPuestoTrabajoLeePorCodigo()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosPuestoTrabajo
        datos.Codigo = "OPERAR01"
        Assert.Equal("OK", nomina.ObtenerPuestoTrabajo(Operacion.Leer, 1, datos))
        Assert.Equal("OPERARIO DE ALMACEN", Trim(New String(datos.Descripcion)))
    End Sub

    <Fact>
    Public Sub ObtenerCategoriaProfesionalDaLaPrimera()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosCategoriaProfesional
        Assert.Equal("OK", nomina.ObtenerCategoriaProfesional(Operacion.Siguiente, datos))
        Assert.Equal("001", New String(datos.CodCategoria))
        Assert.Equal("OFICIAL DE PRIMERA", Trim(New String(datos.DescCategoria)))
    End Sub

    <Fact>
    Public Sub TratarIncidenciasGrabaLaIncidenciaDeUnTrabajadorQueExiste()
        Dim camino As String = Instalacion.Copiar()
        Dim nomina As Nomina = Instalacion.Conectada(camino)
        Dim datos As New DatosIncidencia
        datos.FechaIncidencia = "20241105"
        datos.CodigoTrab = "000001"
        datos.codigoCentro = "00001"
        datos.CodigoInci = "009"
        Assert.Equal("OK", nomina.TratarIncidencias(1, datos))
        Assert.StartsWith("000012024110500000100001009", File.ReadAllText(camino & "INCIDENC.TXT"))
        datos.CodigoTrab = "999999"
        Assert.Equal("El trabajador no existe en la empresa", nomina.TratarIncidencias(1, datos))
    End Sub

    <Fact>
    Public Sub ObtenerDatosArbolImputacionLeePorClave()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosImputacionArbol
        datos.Reg2ImputClave = "0101010002"
        Assert.Equal("OK", nomina.ObtenerDatosArbolImputacion(1, datos))
        Assert.Equal("MONTAJE LINEA 1 TARDE", Trim(New String(datos.Reg2ImputDest)))
    End Sub

    <Fact>
    Public Sub ObtenerDatosNodosImputacionLeePorNiveles()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosImputacionNodo
        datos.Level1 = "01"
        datos.Level2 = "01"
        datos.Level3 = "00"
        datos.Level4 = "0000"
        Assert.Equal("OK", nomina.ObtenerDatosNodosImputacion(1, datos))
        Assert.Equal("MONTAJE", Trim(New String(datos.Description)))
    End Sub

    <Fact>
    Public Sub NuevoYModificarSeRechazan()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosEmpresa
        Assert.Equal("Acción no permitida", Assert.Throws(Of Exception)(Function() nomina.TratarEmpresa(Operacion.Nuevo, 1, datos)).Message)
        Assert.Equal("Acción no permitida", Assert.Throws(Of Exception)(Function() nomina.TratarEmpresa(Operacion.Modificar, 1, datos)).Message)
    End Sub

    <Fact>
    Public Sub CodigoDeTrabajadorQueNoTieneSeisCaracteresSeRechaza()
        Dim nomina As Nomina = Instalacion.Conectada(Instalacion.Copiar())
        Dim datos As New DatosTrabajador
        For Each codigo As String In {"ABC", "1234567"}
            Assert.Equal("El formato del código del trabajador no es válido",
                         Assert.Throws(Of Exception)(Function() nomina.TratarTrabajador(Operacion.Leer, 1, 0, codigo, datos)).Message)
        Next
    End Sub

End Class
