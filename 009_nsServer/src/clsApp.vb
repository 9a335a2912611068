Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Runtime.Remoting
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary

Imports System.Security.Cryptography

Imports System.Data.SqlClient

Imports ns

Imports nsDB

Imports nsLogin

Public Class clsApp

    ''' <summary>
    ''' Keys are clsTicket values, and clsTicket overrides Equals and GetHashCode, so a ticket sent
    ''' back by a client finds its entry when its number and issue time match, even though it is a
    ''' different object.
    ''' </summary>
    Public lstUser As New Dictionary(Of clsTicket, clsUserInfo)

    Private _smtpServer As ndMail.clsSmtpServer
    Public ReadOnly Property smtpServer() As ndMail.clsSmtpServer
        Get
            ' Built on first read from the whole config item list and reused after that, so config
            ' changes made later do not reach the SMTP server object.
            If IsNothing(_smtpServer) Then
                Dim dicCfg As Dictionary(Of String, String) = config.ndLstItem
                _smtpServer = New ndMail.clsSmtpServer(dicCfg)
            End If
            Return _smtpServer
        End Get
    End Property

    Public WithEvents ndTcp As clsTcpListener(Of Int32)

    Public ReadOnly Property debugMode() As Boolean
        Get
            ' A missing "debugMode" key counts as False; otherwise the value must convert with
            ' CBool, and only True enables debug mode.
            If Not config.ndLstItem.ContainsKey("debugMode") OrElse Not CBool(config.item("debugMode")) Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property appPath() As String
        Get
            Return My.Application.Info.DirectoryPath
        End Get
    End Property

    Public Event evMessageReceived(ByVal client As clsTcpChannel(Of Int32), ByVal msg As String)

    ''' <summary>
    ''' Raises every message from the TCP listener again, unchanged, as clsApp's own event, so
    ''' handlers can subscribe here without touching ndTcp.
    ''' </summary>
    Private Sub ndTcp_evMessageReceived(client As clsTcpChannel(Of Int32), msg As String) Handles ndTcp.evMessageReceived
        RaiseEvent evMessageReceived(client, msg)
    End Sub

End Class
