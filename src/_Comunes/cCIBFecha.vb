Imports System.Globalization

Namespace _Comunes

    ''' <summary>Helpers on plain dates, shared by the date wrapper and the calendar.</summary>
    <Serializable()> _
    Public Class cCIBFechaBase
        ''' <summary>Calendar days are compared without their time.</summary>
        Public Shared Function Truncar(ByVal aFecha As Date) As Date
            Return aFecha.Date
        End Function
    End Class

    ''' <summary>
    ''' A date that may be missing: IsNothing tells the caller to fall back (to today, usually)
    ''' when a query value or an Ajax argument does not make a date.
    ''' </summary>
    <Serializable()> _
    Public Class cCIBFecha
        Inherits cCIBFechaBase

        Public Fecha As Date
        Public IsNothing As Boolean = True

        Public Sub New(ByVal aTexto As String, ByVal aFormato As String, ByVal aNoUsado As Object)
            IsNothing = Not Date.TryParseExact(aTexto, aFormato, CultureInfo.InvariantCulture, DateTimeStyles.None, Fecha)
        End Sub

        Public Sub New(ByVal aFecha As Date)
            Fecha = aFecha
            IsNothing = False
        End Sub

        ''' <summary>A yyyyMMdd number, as the browser sends it.</summary>
        Public Sub New(ByVal aFecha As Integer)
            Me.New(aFecha.ToString(CultureInfo.InvariantCulture), "yyyyMMdd", Nothing)
        End Sub

        Public Sub New(ByVal aAnio As Integer, ByVal aMes As Integer, ByVal aDia As Integer, ByVal aHora As Integer, ByVal aMinuto As Integer, ByVal aSegundo As Integer)
            Try
                Fecha = New Date(aAnio, aMes, aDia, aHora, aMinuto, aSegundo)
                IsNothing = False
            Catch ex As ArgumentOutOfRangeException
            End Try
        End Sub

        Public ReadOnly Property Dia() As Integer
            Get
                Return Fecha.Day
            End Get
        End Property
    End Class

End Namespace
