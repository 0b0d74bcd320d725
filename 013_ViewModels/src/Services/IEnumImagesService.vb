' Returns image bytes for a PinLinkTyp value from HumanResourcesEnums.
Imports HumanResourcesEnums

Namespace Services
    Public Interface IEnumImagesService
        Function GetImage(pinLinkTyp As PinLinkTyp) As Byte()
    End Interface
End Namespace
