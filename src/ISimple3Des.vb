''' <summary>
''' Encrypts text to Base64 and back with the key the implementing object was made with.
''' </summary>
Public Interface ISimple3Des
    Function Cifrar(ByVal plaintext As String) As String
    Function Decifrar(ByVal encryptedtext As String) As String
End Interface
