''' <summary>
''' A library of functions, put together mostly to handle various file snapshot and LineStyles business.
''' </summary>
''' <remarks></remarks>
Friend Module Utilities

#Region " IsByte; IsSingle "

  ''' <summary>
  ''' Any exception from CSng counts as False. Nothing converts to 0 and so counts as True.
  ''' </summary>
  Public Function IsSingle(ByVal expr As Object) As Boolean
    Try
      Dim result As Single = CSng(expr)
    Catch
      Return False
    End Try
    Return True
  End Function

  ''' <summary>
  ''' CByte fails outside 0 to 255, which makes this the range check for colour channels.
  ''' </summary>
  Public Function IsByte(ByVal expr As Object) As Boolean
    Try
      Dim result As Byte = CByte(expr)
    Catch
      Return False
    End Try
    Return True
  End Function

#End Region


  Function degrees2Rads(ByVal degrees As Single) As Single
    ' For example, 180 degrees gives pi and 90 gives about 1.5708.
    Return (degrees * CSng(Math.PI) / 180)
  End Function


#Region " getNewFilename "

  ''' <summary>
  ''' Constructs a new filename for the specified location, based on a
  '''   template file name.  This method will find the next non-existant
  '''   filename based on this template.  Its behavior is best illustrated
  '''   by an example.
  ''' </summary>
  ''' <param name="location"></param>
  ''' <param name="prototypeFilename"></param>
  ''' <returns></returns>
  ''' <remarks>
  ''' <para>
  '''   Assume that the path <paramref name="location"/> contains no
  '''   files.  It alo has some subfolders, but they don't matter.
  '''   <br/>
  '''   Given a filename of "test.txt", this method will find the next
  '''   unused filename in the following progression:
  ''' </para>
  ''' <para>
  ''' <list type="number">
  '''  <item>"<paramref name="location"/>\test.txt"</item>
  '''  <item>"<paramref name="location"/>\test [1].txt"</item>
  '''  <item>"<paramref name="location"/>\test [2].txt"</item>
  '''  <item>"<paramref name="location"/>\test [3].txt"</item>
  '''  <item>and so on</item>
  ''' </list>
  ''' </para>
  ''' </remarks>
  Function getNewFilename( _
    ByVal location As String, _
    ByVal prototypeFilename As String, _
    Optional ByVal formatter As FilenameFormatter = Nothing _
  ) As String

    ' When no formatter is given, the " [n]" suffix of DefaultFormatter is used.
    Dim formatFilenameObj As FilenameFormatter = formatter
    If formatFilenameObj Is Nothing Then
      formatFilenameObj = New FilenameFormatter.DefaultFormatter()
    End If

    Dim rootname As String = IO.Path.GetFileNameWithoutExtension(prototypeFilename)
    Dim extension As String = IO.Path.GetExtension(prototypeFilename)
    Dim counter As Integer = 1
    ' The prototype name is tried before any numbered name. If "test.txt" and "test [1].txt"
    ' exist, the result is "test [2].txt".
    Dim nextname As String = IO.Path.Combine(location, prototypeFilename)
    ' File.Exists is False for a folder, so a folder with the same name does not move the search
    ' on.
    Do While IO.File.Exists(nextname)
      nextname = IO.Path.Combine( _
          location, formatFilenameObj.getFilename(rootname, counter) & extension)
      counter += 1
    Loop

    Return nextname
  End Function
#End Region

#Region " getColor "

  ''' <summary>
  ''' data must not be Nothing, and blank text returns def.
  ''' </summary>
  Public Function getColor(ByVal data As String, ByVal separator As Char, ByVal def As System.Drawing.Color) As System.Drawing.Color
    ' string is "rrr ggg bbb"
    If data.Trim.Length = 0 Then Return def
    Dim tmp() As String = data.Trim.Split(separator)
    If tmp.Length <> 3 Then Return def
    ' Each part must fit in a Byte, so "256" or "-1" returns def.
    If Not IsByte(tmp(0)) Or Not IsByte(tmp(1)) Or Not IsByte(tmp(2)) Then
      Return def
    End If
    Return System.Drawing.Color.FromArgb(CInt(tmp(0)), CInt(tmp(1)), CInt(tmp(2)))
  End Function

  ''' <summary>
  ''' Alpha is not written, and getColor always gives back alpha 255, so a round trip loses
  ''' transparency.
  ''' </summary>
  Public Function getColorString(ByVal color As System.Drawing.Color, ByVal separator As Char) As String
    ' returns a string like this:
    '   rrr ggg bbb
    Return CStr(color.R) & separator & CStr(color.G) & separator & CStr(color.B)
  End Function

#End Region


#Region " FilenameFormatter "

  ''' <summary>
  ''' This interface formats and returns a string which will be used by this 
  ''' module's getNewFilename function when it attempts to find the next
  ''' available filename. See <see cref="Utilities.getNewFilename">here </see>
  ''' for more information.
  ''' </summary>
  ''' <remarks></remarks>
  Interface FilenameFormatter

    ''' <summary>
    ''' This method formats and returns a filename, usually just
    '''   using the given filename and integer.
    ''' </summary>
    ''' <param name="root">The rootname of a file without its extension.  This
    '''   is never an entire path, only a filename.</param>
    ''' <param name="counter">Some number which is in sequence.</param>
    ''' <returns>If <list><item><paramref name="root"/> is "test.txt"</item>
    '''   <item><paramref name="counter"/> is 1</item></list>this may
    '''   simply return "test [1]" (without quotes).</returns>
    ''' <remarks></remarks>
    Function getFilename(ByVal root As String, ByVal counter As Integer) As String

    ''' <summary>
    ''' This is the default <see cref="Utilities.FilenameFormatter"/>,
    ''' and is used by this module's <see cref="Utilities.getNewFilename"/>
    ''' function.
    ''' </summary>
    ''' <remarks></remarks>
    Class DefaultFormatter : Implements FilenameFormatter

      Public Function getFilename( _
          ByVal root As String, ByVal counter As Integer) As String _
          Implements FilenameFormatter.getFilename

        ' For example, "test" and 2 give "test [2]". The caller appends the extension.
        Return root & " [" & CStr(counter) & "]"
      End Function

    End Class

  End Interface

#End Region

End Module
