Public Class IntelHexStructure

    Public address As UInt16  'unsigned int 16 - 2 byte
    Public data As Byte()        'unsigned char [256] - 1 byte
    Public dataLen As Integer         'integer - 4 byte
    Public type As Integer    'unsigned int - 2 byte
    Public checksum As Byte      'unsigned char - 1 byte

    Public Sub New()
        ' ReDim data(255) allocates 256 bytes, indices 0 to 255.
        ReDim data(255)
    End Sub
End Class
