' Stand-in for the MSXML2 type library (Microsoft XML). The PivotCubeX interop (037) names
' IXMLDOMElement in LoadFromXML/SaveToXML; nothing in the project calls those, so the type carries
' no members.
Namespace MSXML2

    Public Interface IXMLDOMElement
    End Interface

End Namespace
