' Runs the base save, then clears the shared l.utenti user source and returns the base result.
Imports ZENLEVIO
Imports nsDB
Imports System.Data.OleDb
Imports ns
Imports nsControls
Imports nsClient

Public Class frmMUsers


    Public Overrides Function fnSalva() As nsClient.frmModelloMod.clsSalvaRis
        fnSalva = MyBase.fnSalva
        l.utenti.fnClear()
    End Function


End Class
