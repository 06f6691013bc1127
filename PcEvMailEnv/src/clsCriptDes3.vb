Imports System.Security.Cryptography
Imports System.Text

'/*==========================================================================*/
'/* 機能：TripleDES による文字列の暗号化・復号                               */
'/*--------------------------------------------------------------------------*/
'/* 備考                                                                     */
'/*     鍵・IV はキー文字列の MD5 から作る。暗号化は Base64 文字列を返す。   */
'/*     失敗した場合（Base64 でない、パディング不正など）は "" を返す。      */
'/*==========================================================================*/
Public Class clsCriptDes3

    ''' <summary>
    ''' With enc True, the UTF-8 bytes of str are encrypted and returned as Base64. With enc False,
    ''' str is read as Base64 and decrypted back to UTF-8 text, so only the same key string reverses
    ''' a result.
    ''' </summary>
    Public Shared Function CryptDesStrs(ByVal str As String, ByVal enc As Boolean, ByVal key As String) As String
        Try
            Using md5 As New MD5CryptoServiceProvider(), des As New TripleDESCryptoServiceProvider()
                des.Key = md5.ComputeHash(Encoding.UTF8.GetBytes(key))
                ' Key and IV both come from the key string's 16-byte MD5, with the IV being its
                ' first 8 bytes, so equal text and key always give equal output.
                des.IV = des.Key.Take(8).ToArray()
                If enc Then
                    Dim vdat() As Byte = Encoding.UTF8.GetBytes(str)
                    Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(vdat, 0, vdat.Length))
                Else
                    Dim vdat() As Byte = Convert.FromBase64String(str)
                    Return Encoding.UTF8.GetString(des.CreateDecryptor().TransformFinalBlock(vdat, 0, vdat.Length))
                End If
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
