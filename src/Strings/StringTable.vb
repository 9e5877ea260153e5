Namespace Strings
	''' <summary>
	''' Holds the add-in's fixed texts as one byte block. Each CachedTextNN accessor returns one
	''' slice, decoded as UTF-8 on first use and then kept in _textCache.
	''' </summary>
	Friend Class StringTable
		''' <summary>
		''' After the shared constructor runs, this holds the restored bytes. Accessors read it by
		''' fixed offsets, so its contents must not change afterwards.
		''' </summary>
		Friend Shared _encodedText As Byte()
		''' <summary>
		''' One slot per accessor, indexed by the number in the accessor's name. Nothing means not
		''' yet decoded.
		''' </summary>
		Friend Shared _textCache As String()

		''' <summary>
		''' offset and length must lie inside _encodedText or GetString throws. The string can have
		''' fewer characters than length when it contains multi-byte UTF-8 sequences.
		''' </summary>
		Private Shared Function DecodeText(index As Integer, offset As Integer, length As Integer) As String
			' Encoding.UTF8 replaces malformed byte sequences with U+FFFD instead of throwing. So
			' a slice that ends inside a multi-byte character still decodes, with a replacement
			' character at the cut.
			Dim text As String = System.Text.Encoding.UTF8.GetString(_encodedText, offset, length)
			' Storing before returning is what makes the cache work, because from the next call on
			' the accessor's If finds this slot not Nothing. index is not range-checked here. A
			' value outside 0 to 50 raises IndexOutOfRangeException, and a wrong in-range index
			' fills another accessor's slot.
			_textCache(index) = text
			' Two threads calling the same accessor at once can both find Nothing and both decode.
			' Each stores and returns a string with the same characters, and the later write stays
			' in the slot.
			Return text
		End Function

		''' <summary>
		''' Offsets are cumulative. CachedText00 covers bytes 0 to 5, so CachedText01 starts at 0 +
		''' 6 = 6 and CachedText02 at 6 + 6 = 12. Changing one length shifts every later offset.
		''' </summary>
		Public Shared Function CachedText00() As String
			' If returns the cached string when it is not Nothing, so DecodeText runs only on the
			' first call.
			Return If(_textCache(0), DecodeText(0, 0, 6))
		End Function

		Public Shared Function CachedText01() As String
			' Starts at 6, right after CachedText00's six bytes 0 to 5, and covers bytes 6 to 11.
			Return If(_textCache(1), DecodeText(1, 6, 6))
		End Function

		Public Shared Function CachedText02() As String
			' One byte at offset 12 decodes to exactly one character. A lone byte of 128 or above
			' is not valid UTF-8 and comes back as U+FFFD.
			Return If(_textCache(2), DecodeText(2, 12, 1))
		End Function

		Public Shared Function CachedText03() As String
			' 13 = 12 + 1, so this slice follows CachedText02's single byte directly.
			Return If(_textCache(3), DecodeText(3, 13, 9))
		End Function

		Public Shared Function CachedText04() As String
			' 22 = 13 + 9, and the ten bytes run through 31.
			Return If(_textCache(4), DecodeText(4, 22, 10))
		End Function

		Public Shared Function CachedText05() As String
			Return If(_textCache(5), DecodeText(5, 32, 4))
		End Function

		Public Shared Function CachedText06() As String
			' Covers bytes 36 to 61, so CachedText07 starts at 36 + 26 = 62.
			Return If(_textCache(6), DecodeText(6, 36, 26))
		End Function

		Public Shared Function CachedText07() As String
			Return If(_textCache(7), DecodeText(7, 62, 13))
		End Function

		Public Shared Function CachedText08() As String
			' 75 = 62 + 13, and this slice ends at 87, so CachedText09 starts at 75 + 13 = 88.
			Return If(_textCache(8), DecodeText(8, 75, 13))
		End Function

		Public Shared Function CachedText09() As String
			Return If(_textCache(9), DecodeText(9, 88, 9))
		End Function

		Public Shared Function CachedText10() As String
			Return If(_textCache(10), DecodeText(10, 97, 9))
		End Function

		Public Shared Function CachedText11() As String
			Return If(_textCache(11), DecodeText(11, 106, 12))
		End Function

		Public Shared Function CachedText12() As String
			Return If(_textCache(12), DecodeText(12, 118, 5))
		End Function

		Public Shared Function CachedText13() As String
			' Two bytes at 123 and 124 form either two one-byte characters or one two-byte
			' character. The result therefore has length 1 or 2.
			Return If(_textCache(13), DecodeText(13, 123, 2))
		End Function

		Public Shared Function CachedText14() As String
			Return If(_textCache(14), DecodeText(14, 125, 9))
		End Function

		Public Shared Function CachedText15() As String
			Return If(_textCache(15), DecodeText(15, 134, 6))
		End Function

		Public Shared Function CachedText16() As String
			' 140 = 134 + 6, and its 17 bytes end at 156.
			Return If(_textCache(16), DecodeText(16, 140, 17))
		End Function

		Public Shared Function CachedText17() As String
			Return If(_textCache(17), DecodeText(17, 157, 24))
		End Function

		Public Shared Function CachedText18() As String
			Return If(_textCache(18), DecodeText(18, 181, 12))
		End Function

		Public Shared Function CachedText19() As String
			' 193 = 181 + 12. The 34 bytes run to 226, and CachedText20 starts at 227.
			Return If(_textCache(19), DecodeText(19, 193, 34))
		End Function

		Public Shared Function CachedText20() As String
			Return If(_textCache(20), DecodeText(20, 227, 13))
		End Function

		Public Shared Function CachedText21() As String
			Return If(_textCache(21), DecodeText(21, 240, 25))
		End Function

		Public Shared Function CachedText22() As String
			Return If(_textCache(22), DecodeText(22, 265, 9))
		End Function

		Public Shared Function CachedText23() As String
			' 274 = 265 + 9. At 53 bytes this slice runs to 326, and CachedText24 begins at 327.
			Return If(_textCache(23), DecodeText(23, 274, 53))
		End Function

		Public Shared Function CachedText24() As String
			Return If(_textCache(24), DecodeText(24, 327, 6))
		End Function

		Public Shared Function CachedText25() As String
			Return If(_textCache(25), DecodeText(25, 333, 43))
		End Function

		Public Shared Function CachedText26() As String
			Return If(_textCache(26), DecodeText(26, 376, 9))
		End Function

		Public Shared Function CachedText27() As String
			Return If(_textCache(27), DecodeText(27, 385, 10))
		End Function

		Public Shared Function CachedText28() As String
			Return If(_textCache(28), DecodeText(28, 395, 11))
		End Function

		Public Shared Function CachedText29() As String
			Return If(_textCache(29), DecodeText(29, 406, 23))
		End Function

		Public Shared Function CachedText30() As String
			' A one-byte slice at 429, so CachedText31 starts at 430.
			Return If(_textCache(30), DecodeText(30, 429, 1))
		End Function

		Public Shared Function CachedText31() As String
			Return If(_textCache(31), DecodeText(31, 430, 5))
		End Function

		Public Shared Function CachedText32() As String
			Return If(_textCache(32), DecodeText(32, 435, 5))
		End Function

		Public Shared Function CachedText33() As String
			Return If(_textCache(33), DecodeText(33, 440, 21))
		End Function

		Public Shared Function CachedText34() As String
			' 461 + 62 = 523, which matches CachedText35's offset.
			Return If(_textCache(34), DecodeText(34, 461, 62))
		End Function

		Public Shared Function CachedText35() As String
			Return If(_textCache(35), DecodeText(35, 523, 7))
		End Function

		Public Shared Function CachedText36() As String
			' Three bytes at 530 to 532 decode to one, two or three characters, depending on how
			' many UTF-8 sequences they form.
			Return If(_textCache(36), DecodeText(36, 530, 3))
		End Function

		Public Shared Function CachedText37() As String
			' 533 = 530 + 3. The 60 bytes run to 592.
			Return If(_textCache(37), DecodeText(37, 533, 60))
		End Function

		Public Shared Function CachedText38() As String
			Return If(_textCache(38), DecodeText(38, 593, 19))
		End Function

		Public Shared Function CachedText39() As String
			Return If(_textCache(39), DecodeText(39, 612, 30))
		End Function

		Public Shared Function CachedText40() As String
			Return If(_textCache(40), DecodeText(40, 642, 28))
		End Function

		Public Shared Function CachedText41() As String
			Return If(_textCache(41), DecodeText(41, 670, 31))
		End Function

		Public Shared Function CachedText42() As String
			Return If(_textCache(42), DecodeText(42, 701, 7))
		End Function

		Public Shared Function CachedText43() As String
			' The longest slice covers 127 bytes, from 708 to 834, so CachedText44 begins at 708 +
			' 127 = 835.
			Return If(_textCache(43), DecodeText(43, 708, 127))
		End Function

		Public Shared Function CachedText44() As String
			Return If(_textCache(44), DecodeText(44, 835, 14))
		End Function

		Public Shared Function CachedText45() As String
			' Length 0 makes GetString return an empty string. That string is not Nothing, so If
			' caches it like any other result, and DecodeText runs only once for slot 45.
			Return If(_textCache(45), DecodeText(45, 849, 0))
		End Function

		Public Shared Function CachedText46() As String
			' Starts at 849 again because the previous slice is empty: 849 + 0 = 849. Both
			' accessors name the same offset, so any change to CachedText45's length must also
			' move this offset and every one after it.
			Return If(_textCache(46), DecodeText(46, 849, 28))
		End Function

		Public Shared Function CachedText47() As String
			Return If(_textCache(47), DecodeText(47, 877, 27))
		End Function

		Public Shared Function CachedText48() As String
			Return If(_textCache(48), DecodeText(48, 904, 29))
		End Function

		Public Shared Function CachedText49() As String
			' 933 + 25 = 958, which is the offset of CachedText50.
			Return If(_textCache(49), DecodeText(49, 933, 25))
		End Function

		''' <summary>
		''' The last slice ends at 958 + 2 = 960, so the block must hold at least 960 bytes.
		''' </summary>
		Public Shared Function CachedText50() As String
			' Slot 50 is the top index of New String(50), so this is the last slot the cache can
			' hold. A further accessor would need a larger array as well as an offset of 960.
			Return If(_textCache(50), DecodeText(50, 958, 2))
		End Function

		''' <summary>
		''' Visual Basic runs a Shared Sub New once, before the first access to any Shared member of
		''' the class. Both fields are therefore set, and the bytes restored, before any accessor's
		''' If reads _textCache.
		''' </summary>
		Shared Sub New()
			' New String(50) has 51 slots, indices 0 to 50, one per accessor.
			_textCache = New String(50) {}
			' The literal holds the bytes in stored form, and the accessors' offsets refer to
			' positions in the restored block. That block has the same length, because the loop
			' changes bytes in place. To hold a restored value b at index i, the literal must
			' contain (b Xor i Xor 170) And 255. Because that value depends on i, inserting or
			' removing a byte means re-deriving every stored byte after it.
			_encodedText = New Byte() {128, 131, 208, 145, 152, 134, 140, 133, 218, 155, 150, 136, 138, 137, 214, 192, 201, 212, 205, 203, 221, 218, 146, 207, 215, 192, 223, 196, 196, 212, 209, 198, 164, 239, 228, 229, 221, 231, 237, 255, 231, 231, 160, 199, 239, 235, 225, 246, 186, 215, 247, 250, 255, 235, 245, 242, 252, 224, 190, 248, 248, 254, 177, 229, 152, 132, 143, 155, 143, 130, 136, 140, 150, 130, 197, 196, 150, 149, 139, 130, 136, 154, 149, 159, 151, 147, 153, 216, 215, 146, 128, 129, 146, 150, 128, 148, 239, 129, 156, 139, 238, 152, 163, 191, 174, 167, 147, 169, 167, 181, 161, 161, 250, 157, 177, 181, 187, 172, 191, 176, 182, 156, 155, 158, 157, 180, 185, 177, 105, 74, 70, 74, 75, 67, 111, 76, 76, 64, 69, 77, 73, 87, 103, 74, 74, 66, 108, 86, 125, 83, 85, 77, 80, 92, 81, 67, 82, 116, 91, 69, 115, 43, 90, 108, 125, 122, 96, 121, 34, 87, 111, 33, 69, 107, 109, 117, 120, 116, 121, 107, 122, 77, 125, 121, 123, 124, 82, 100, 98, 99, 123, 123, 88, 40, 7, 25, 23, 79, 62, 8, 17, 22, 12, 21, 70, 48, 13, 17, 18, 18, 22, 89, 61, 10, 14, 15, 23, 29, 4, 81, 50, 5, 21, 2, 35, 37, 47, 42, 38, 12, 62, 40, 35, 55, 37, 3, 42, 40, 39, 46, 25, 41, 61, 56, 42, 58, 124, 28, 60, 115, 17, 63, 57, 57, 45, 56, 197, 222, 219, 137, 236, 195, 195, 206, 201, 192, 200, 243, 195, 198, 199, 209, 213, 201, 253, 215, 223, 221, 208, 216, 146, 225, 213, 208, 213, 195, 219, 199, 170, 249, 253, 231, 253, 175, 223, 229, 237, 244, 205, 238, 226, 226, 232, 214, 234, 250, 251, 252, 200, 246, 249, 234, 225, 179, 241, 247, 226, 242, 230, 181, 184, 142, 143, 140, 128, 226, 230, 161, 131, 129, 133, 141, 215, 166, 128, 129, 147, 143, 145, 150, 144, 158, 144, 221, 189, 131, 132, 152, 153, 153, 212, 179, 165, 185, 232, 136, 187, 187, 163, 142, 131, 135, 224, 128, 180, 164, 172, 172, 174, 190, 187, 173, 171, 173, 185, 231, 149, 161, 191, 164, 166, 149, 187, 173, 27, 127, 90, 64, 67, 120, 69, 67, 70, 76, 87, 71, 84, 74, 119, 64, 78, 79, 81, 87, 89, 76, 118, 105, 112, 19, 100, 67, 95, 90, 99, 92, 100, 111, 103, 126, 46, 92, 105, 121, 118, 106, 110, 102, 117, 42, 69, 119, 121, 115, 113, 75, 91, 88, 89, 83, 77, 96, 120, 126, 97, 122, 123, 113, 15, 7, 27, 25, 15, 12, 9, 27, 11, 6, 23, 18, 107, 106, 110, 104, 112, 86, 85, 84, 83, 82, 81, 80, 95, 94, 93, 92, 91, 90, 89, 88, 103, 102, 101, 100, 99, 98, 97, 96, 111, 110, 109, 108, 107, 106, 105, 104, 119, 118, 117, 116, 115, 114, 113, 112, 127, 126, 125, 124, 123, 122, 121, 120, 135, 134, 133, 132, 131, 130, 129, 128, 143, 174, 170, 129, 218, 135, 242, 192, 200, 155, 152, 197, 158, 178, 182, 144, 159, 158, 157, 156, 155, 154, 153, 152, 167, 166, 165, 164, 163, 162, 161, 160, 175, 174, 173, 172, 171, 170, 169, 168, 183, 182, 181, 180, 179, 178, 177, 176, 191, 190, 189, 188, 187, 186, 185, 184, 199, 198, 197, 196, 195, 194, 193, 192, 207, 206, 205, 204, 203, 202, 201, 232, 240, 201, 204, 200, 207, 191, 172, 149, 147, 158, 166, 132, 190, 152, 154, 146, 134, 162, 166, 161, 140, 254, 141, 250, 242, 243, 242, 246, 244, 134, 134, 246, 152, 157, 224, 239, 154, 237, 153, 228, 229, 226, 147, 227, 147, 239, 231, 230, 4, 24, 98, 125, 108, 2, 111, 25, 103, 16, 20, 16, 96, 23, 29, 97, 124, 126, 0, 14, 11, 123, 8, 9, 119, 113, 9, 7, 116, 115, 5, 6, 75, 62, 95, 58, 59, 59, 95, 75, 58, 52, 52, 86, 67, 85, 55, 48, 46, 90, 43, 45, 47, 88, 47, 89, 32, 39, 33, 86, 37, 86, 87, 84, 46, 61, 45, 59, 58, 7, 9, 77, 11, 13, 19, 21, 7, 11, 8, 0, 30, 91, 14, 28, 12, 12, 21, 18, 28, 83, 31, 23, 86, 61, 32, 55, 106, 31, 58, 32, 35, 24, 37, 35, 38, 44, 55, 97, 53, 50, 52, 53, 53, 41, 44, 42, 126, 42, 44, 125, 38, 60, 112, 16, 35, 35, 59, 22, 235, 239, 136, 155, 158, 157, 154, 141, 205, 205, 204, 216, 136, 170, 174, 230, 213, 213, 204, 216, 221, 203, 156, 200, 193, 147, 209, 197, 150, 222, 218, 211, 229, 203, 226, 253, 236, 248, 227, 255, 238, 231, 174, 226, 233, 234, 164, 227, 245, 233, 184, 244, 241, 237, 249, 189, 243, 224, 227, 248, 229, 227, 245, 251, 137, 142, 198, 163, 186, 173, 204, 185, 144, 138, 141, 182, 143, 137, 128, 138, 141, 168, 157, 149, 155, 156, 136, 221, 148, 154, 130, 130, 130, 215, 131, 156, 164, 175, 167, 190, 238, 172, 163, 191, 172, 166, 178, 251, 230, 148, 161, 169, 191, 184, 172, 249, 173, 186, 191, 178, 188, 183, 240, 166, 191, 185, 176, 186, 93, 11, 75, 70, 92, 65, 73, 95, 47, 41, 110, 78, 82, 79, 77, 75, 93, 27, 89, 79, 95, 86, 80, 92, 80, 95, 85, 17, 66, 88, 20, 65, 120, 98, 101, 39, 46, 90, 98, 104, 122, 115, 101, 98, 114, 98, 96, 37, 127, 105, 106, 118, 108, 63, 115, 126, 113, 102, 98, 98, 44, 55, 25, 31}
			' Runs once, before any accessor, and restores each byte in place. Running the loop
			' again would apply the same XOR and undo it.
			For index As Integer = 0 To _encodedText.Length - 1
				' Once index passes 255, the XOR can exceed a byte. And 255 keeps the low eight
				' bits so CByte does not overflow. A stored 0 at index 256 gives 0 Xor 256 Xor 170
				' = 426, masked to 170.
				_encodedText(index) = CByte((_encodedText(index) Xor index Xor 170) And 255)
			Next
		End Sub
	End Class
End Namespace
