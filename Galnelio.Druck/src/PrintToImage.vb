''' <summary>
''' Holds a list of images together with settings for background colour, output path, file name,
''' separator, file extension and image format. Whether image output is active depends only on an
''' instance existing, since IstPrintToImageAktiv tests the reference and nothing else. The list is
''' created lazily, and every setting is a plain field behind a property with no validation.
''' </summary>
Public Class PrintToImage

  ' Mit allen Bildern:
  Private m_BilderListe As List(Of Image)
  ' Wenn nur ein Bild gedruckt wird:
  Private m_BilderAufFestplatteSpeichern As Boolean
  Private m_BackgroundColor As Color

  ' Für das automatische vergeben der Datei-Endung:
  Private m_OutputPath As String
  Private m_FileName As String
  Private m_SeperatorFileNameAndNummer As String
  Private m_FileExtension As String
  Private m_ImageFormat As Imaging.ImageFormat

  ''' <summary>
  ''' Returns True for any non-null instance; no property such as BilderAufFestplatteSpeichern is
  ''' inspected.
  ''' </summary>
  Public Shared Function IstPrintToImageAktiv(p_PrintToImage As PrintToImage) As Boolean
    If p_PrintToImage IsNot Nothing Then
      Return True
    End If
    Return False
  End Function

  ''' <summary>
  ''' The defaults pair the .png extension with ImageFormat.Png, but the two are stored
  ''' independently, so changing one property does not update the other. SeperatorFileNameAndNummer
  ''' is not set here and stays Nothing until it is assigned.
  ''' </summary>
  Public Sub New()
    m_BilderAufFestplatteSpeichern = False
    m_OutputPath = ""
    m_FileName = ""
    m_FileExtension = ".png"
    m_BackgroundColor = Color.White
    m_ImageFormat = Imaging.ImageFormat.Png
  End Sub
  ''' <summary>
  ''' The list is created on first access, so this property never returns Nothing, and repeated
  ''' calls return the same list instance.
  ''' </summary>
  Public ReadOnly Property BilderListe As List(Of Image)
    Get
      If m_BilderListe Is Nothing Then
        m_BilderListe = New List(Of Image)
      End If
      Return m_BilderListe
    End Get
  End Property

  Public Property BilderAufFestplatteSpeichern As Boolean
    Get
      Return m_BilderAufFestplatteSpeichern
    End Get
    Set(value As Boolean)
      m_BilderAufFestplatteSpeichern = value
    End Set
  End Property
  Public Property BackgroundColor As Color
    Get
      Return m_BackgroundColor
    End Get
    Set(value As Color)
      m_BackgroundColor = value
    End Set
  End Property

  Public Property OutputPath As String
    Get
      Return m_OutputPath
    End Get
    Set(value As String)
      m_OutputPath = value
    End Set
  End Property
  Public Property FileName As String
    Get
      Return m_FileName
    End Get
    Set(value As String)
      m_FileName = value
    End Set
  End Property
  Public Property SeperatorFileNameAndNummer As String
    Get
      Return m_SeperatorFileNameAndNummer
    End Get
    Set(value As String)
      m_SeperatorFileNameAndNummer = value
    End Set
  End Property
  Public Property FileExtension As String
    Get
      Return m_FileExtension
    End Get
    Set(value As String)
      m_FileExtension = value
    End Set
  End Property
  Public Property ImageFormat As Imaging.ImageFormat
    Get
      Return m_ImageFormat
    End Get
    Set(value As Imaging.ImageFormat)
      m_ImageFormat = value
    End Set
  End Property
End Class
