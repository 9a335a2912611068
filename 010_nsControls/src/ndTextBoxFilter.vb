Imports System.ComponentModel

''' <summary>
''' Casella filtro nel pannello di un form lista: il testo diventa un filtro sulla colonna ndNomeCampo
''' (inizia con / contiene / uguale); a ogni modifica alza evFilterChanged e il form ricarica la griglia.
''' </summary>
Public Class ndTextBoxFilter
    Inherits TextBox
    Implements iCtlFilter

    Public Enum enTipoFiltro
        Inizio = 0
        Contiene = 1
        Uguale = 2
    End Enum

    Public Event evFilterChanged(ByVal sender As iCtlFilter, ByVal e As EventArgs) Implements iCtlFilter.evFilterChanged

    ''' <summary>Colonna filtrata.</summary>
    Public Property ndNomeCampo As String

    <DefaultValue(GetType(enTipoFiltro), "Inizio")>
    Public Property ndTipoFiltro As enTipoFiltro = enTipoFiltro.Inizio

    ''' <summary>True: il filtro lo costruisce il form (ndFilter è Nothing), il controllo segnala solo il cambio.</summary>
    <DefaultValue(False)>
    Public Property ndCustom As Boolean

    ''' <summary>Filtro dal testo; Nothing se il testo è vuoto.</summary>
    <Browsable(False)>
    Public ReadOnly Property ndFilter As ns.iFilter Implements iCtlFilter.ndFilter
        Get
            If ndCustom OrElse Text = "" OrElse String.IsNullOrEmpty(ndNomeCampo) Then Return Nothing
            Select Case ndTipoFiltro
                Case enTipoFiltro.Contiene : Return New ns.clsFilter(ns.ndEnum.enFilterType.contieneVal, ndNomeCampo, Text)
                Case enTipoFiltro.Uguale : Return New ns.clsFilter(ns.ndEnum.enFilterType.ugualeVal, ndNomeCampo, Text)
                Case Else : Return New ns.clsFilter(ns.ndEnum.enFilterType.iniziaPer, ndNomeCampo, Text)
            End Select
        End Get
    End Property

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        RaiseEvent evFilterChanged(Me, EventArgs.Empty)
    End Sub
End Class
