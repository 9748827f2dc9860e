''' <summary>The About page over HTTP, and the rules it and the header rest on.</summary>
Public Class AcercaDe

    ''' <summary>
    ''' Opens About.aspx as an ordinary user and pins the header menu, the version block and the
    ''' user agent; the path line and the super administrator's settings must stay hidden.
    ''' </summary>
    <Fact>
    Public Sub MuestraCabeceraVersionFechasYNavegador()
        Dim Html As String = New Navegador().GetPagina("About.aspx")
        ' The title is compared after turning CRLF into LF, so the check does not depend on the
        ' line endings the page is written with.
        Assert.Contains("<title>" & vbLf & vbTab & "Acerca de" & vbLf & "</title>", Html.Replace(vbCrLf, vbLf))
        Assert.Contains("<li><a href=""./WFPrimerVistazo.aspx"">Primer vistazo</a></li>", Html)
        Assert.Contains("<a href=""./WFCalendario.aspx?id=1"">Calendario</a>", Html)
        Assert.Contains("<a href=""./WFPrimerVistazo.aspx?id=2"">Proyectos</a>", Html)
        Assert.DoesNotContain("Archivo", Html)
        Assert.DoesNotContain("class=""active""", Html)
        Assert.Contains("<b>Nombre Versión: </b>Plan 3.2", Html)
        Assert.Contains("<b>Fecha Versión: </b>2018.11.28", Html)
        Assert.Contains("<b>Ultima fecha de modificación: </b>1601.01.01", Html)
        Assert.Contains("<b>User Agent: </b>Mozilla/5.0 (X11; Linux x86_64) Pruebas/1.0", Html)
        Assert.DoesNotContain("<b>Path: </b>", Html)
    End Sub

    ''' <summary>
    ''' Grants super administrator to the seeded user for one request; the Finally block takes it
    ''' back and closes the connection, so later tests see the seeded row.
    ''' </summary>
    <Fact>
    Public Sub UnSuperadministradorVeTambienLaConfiguracion()
        Dim Base As cBasedatos = BaseDelSitio()
        Base.Ejecutar("UPDATE EMPLEADOS SET SUPERADMINISTRADOR=1 WHERE DNI='00000001R'")
        Try
            Dim Html As String = New Navegador().GetPagina("About.aspx")
            Assert.Contains("<b>Formato Conexión: </b>sqlite", Html)
            Assert.Contains("<b>Modo de pre-autenticacion: </b>registro", Html)
            Assert.Contains("<b>info rootkey: </b>SOFTWARE\Plan\Bases De Datos", Html)
            Assert.Contains("<b>key: </b>Plan", Html)
            Assert.Contains("<b>Navegador: </b>", Html)
            ' The first row of cAppVersionInfo.Comentarios appears as a bold title followed by its
            ' text.
            Assert.Contains("<b>3.2: </b>Calendario con vista anual", Html)
            Assert.Matches("<b>Path: </b>[^<]*/src/", Html)
        Finally
            Base.Ejecutar("UPDATE EMPLEADOS SET SUPERADMINISTRADOR=0 WHERE DNI='00000001R'")
            Base.Cerrar()
        End Try
    End Sub

    <Fact>
    Public Sub GetWordTraduceLiteralesYListasYDejaLosDatos()
        Dim Ingles As New cComunArea(BaseNueva(), "00000003A")
        ' A leading ¬ marks a literal to translate: this user gets the translation, a literal
        ' without one comes back without the mark, each quoted item of a list is translated, text
        ' without the mark is left alone, and the other user gets the literal unmarked.
        Assert.Equal("About", Ingles.GetWord("¬Acerca de"))
        Assert.Equal("Sin traducción", Ingles.GetWord("¬Sin traducción", Nothing))
        Assert.Equal("""Calendar"",""Otro""", Ingles.GetWord("¬""Calendario"",""Otro"""))
        Assert.Equal("Acerca de", Ingles.GetWord("Acerca de"))
        Assert.Equal("Acerca de", New cComunArea(Ingles.BaseDatos, "00000001R").GetWord("¬Acerca de"))
    End Sub

    <Fact>
    Public Sub LaConfiguracionSinClaveTomaSuValorPorDefecto()
        Dim Com As New cComunArea(BaseNueva(), "00000001R")
        ' For keys missing from the configuration, Habilitado gives False, EsVisible gives True,
        ' and the value getters give the empty string or the default passed in; once a key is
        ' stored, 0 and 1 read as False and True.
        Assert.False(Com.Habilitado("NO_EXISTE"))
        Assert.True(Com.EsVisible("NO_EXISTE"))
        Assert.Equal("", Com.Get_ConfigValue2("NO_EXISTE"))
        Assert.Equal("cabecera", Com.Get_ConfigValue2String("NO_EXISTE", "cabecera"))
        Assert.Equal(100.0, Com.Get_ConfigValue2DoubleValue("NO_EXISTE", 100))
        Configurar(Com.BaseDatos, "CLAVE", "0")
        Assert.False(Com.EsVisible("CLAVE"))
        Configurar(Com.BaseDatos, "CLAVE", "1")
        Assert.True(Com.Habilitado("CLAVE"))
        Assert.Equal(1.0, Com.Get_ConfigValue2DoubleValue("CLAVE", 100))
    End Sub

    <Fact>
    Public Sub UnUsuarioDesconocidoEsAnonimoYNoAbreRepositorios()
        ' An unknown employee gets no repositories at all; a known one still gets Nothing for a
        ' repository it cannot open, and repository 1 comes back as a calendar.
        Dim Com As New cComunArea(BaseNueva(), "NADIE")
        Assert.Null(Com.RepositoriosTodos)
        Assert.Null(Com.RepositorioXId("1"))
        Dim Ana As New cComunArea(Com.BaseDatos, "00000001R")
        Assert.Null(Ana.RepositorioXId("3"))
        Assert.Equal(cRepositorio.eTipo.tCalendario, Ana.RepositorioXId("1").Tipo)
    End Sub
End Class
