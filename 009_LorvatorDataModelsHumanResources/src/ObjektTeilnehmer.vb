' Holds plain data that pairs an object GUID with a participant GUID, with integer type, role and
' sort codes and free-text Funktion.
Partial Public Class ObjektTeilnehmer
    Public Property ZuweisungUID As System.Guid
    Public Property ObjektTyp As Integer
    Public Property TeilnehmerTyp As Integer
    Public Property Rolle As Integer
    Public Property SortId As Integer
    Public Property ObjektUID As System.Guid
    Public Property TeilnehmerUID As System.Guid
    Public Property Funktion As String
End Class
