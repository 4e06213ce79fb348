''' <summary>
''' One record's address, type, checksum and a 32-byte data buffer with its used length.
''' </summary>
Public Class SRecordStructure
    Public address As UInt32
    Public data(31) As Byte
    Public dataLen As Integer
    Public type As Integer
    Public checksum As Byte

End Class
