''' <summary>
''' Each member's value follows its position, so add new names only at the end.
''' </summary>
Public Enum InterfaceName
    'Names of the server interfaces. These interfaces are hard-
    'coded into the application and dll's.

    SignOnClient
    MenuClient
    ScreenClient
    GridClient
    DeliveryClient
    AgentClient
    SignOnServer
    MenuServer
    ScreenServer
    GridServer
    DeliveryServer
    AgentServer
    ' The server processes' interfaces the client also reports in SignonRet, named as the server names them.
    Delivery
    Dl_Via
    OnLinePrint
    PrintServer
    IndexNetGetDocProc
    MileVan

End Enum
