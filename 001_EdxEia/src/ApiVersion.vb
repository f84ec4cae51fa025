''' <summary>
''' Which generation of the agency's web API a ServerDatabase talks to.
''' </summary>
Public Enum ApiVersion
    APIv1
    APIv2
End Enum
