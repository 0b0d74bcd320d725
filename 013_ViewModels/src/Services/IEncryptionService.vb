' Pairs string-to-string Encrypt and Decrypt operations in one interface.
Namespace Services
    Public Interface IEncryptionService
        Function Decrypt(text As String) As String
        Function Encrypt(text As String) As String
    End Interface

End Namespace
