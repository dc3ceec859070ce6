' Holds the main window's connection managers as WithEvents fields, so any method with a Handles
' clause on them binds to whichever instance is currently assigned.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports C1.Win.C1Command
Imports SoltaVel
Imports AmsCoreBase
Imports IMainInterface
Imports Ams.FenvoZa
Imports Ams.AmsScreens
Imports System.Security.Cryptography
Imports SolvoVia.SolvoVia
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows
Imports System.Runtime.CompilerServices
Imports Ams.Core
Partial Public Class mdiMain
    Inherits DalreLix.DalreLix
    Private WithEvents TunnelMgr As TunnelManager
    Private WithEvents MenuChannel As ClientChannelManager
    ''' <summary>
    ''' A second, separate ClientChannelManager field, so its events are handled apart from
    ''' MenuChannel's.
    ''' </summary>
    Private WithEvents DeliveryChannel As ClientChannelManager
    Private WithEvents oDeliveryAgentSocketChannelManager As SocketChannelManager
End Class
