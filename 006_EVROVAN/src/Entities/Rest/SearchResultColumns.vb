' Builds the list of column names a search REST request asks for from a flags value of the entity
' SearchResultsColumns enumeration. FromEntityColumns tests each flag with a bitwise And and
' appends the matching shared read-only name. The array order therefore follows the sequence of
' tests, not the flag values or the order in which the caller combined them. The class holds no
' state, and its private constructor keeps it from being instantiated.
Imports EVROVAN.Entities

Namespace Entities.Rest
<System.Serializable()> _
Public NotInheritable Class SearchResultColumns

  Private Sub New()
  End Sub

  ''' <summary>
  ''' A value with no flags set still returns a one-element array, {"nb_results"}. For example, ID
  ''' Or TITLE gives {"nb_results", "id", "title"}, because the ID test comes before the TITLE test.
  ''' </summary>
  Public Shared Function FromEntityColumns(order As EVROVAN.Entities.SearchResultsColumns) As String()

    ' The first entry is a literal rather than the NbResults property, so the two texts stay equal
    ' only by hand. This entry is added whatever flags are set.
    Dim columnList As New List(Of String)() From {
      "nb_results"
    }

    ' A nonzero And result means the flag's bits are present in order. Each flag is tested once
    ' and every name below is distinct, so no name is added twice.
    If (order And SearchResultsColumns.AffiliationLink) > 0 Then
      columnList.Add(AffiliationLink)
    End If

    If (order And SearchResultsColumns.AvailableForSubscription) > 0 Then
      columnList.Add(AvailableForSubscription)
    End If

    If (order And SearchResultsColumns.ConceptualCategory) > 0 Then
      columnList.Add(Cat2)
    End If

    If (order And SearchResultsColumns.ConceptualCategoryHierarchy) > 0 Then
      columnList.Add(Cat2Hierarchy)
    End If

    If (order And SearchResultsColumns.CreationDate) > 0 Then
      columnList.Add(CreationDate)
    End If

    If (order And SearchResultsColumns.CreatorId) > 0 Then
      columnList.Add(CreatorId)
    End If

    If (order And SearchResultsColumns.CreatorName) > 0 Then
      columnList.Add(CreatorName)
    End If

    If (order And SearchResultsColumns.FlvUrl) > 0 Then
      columnList.Add(FlvUrl)
    End If

    If (order And SearchResultsColumns.ID) > 0 Then
      columnList.Add(Id)
    End If

    If (order And SearchResultsColumns.KEYWORDS) > 0 Then
      columnList.Add(Keywords)
    End If

    If (order And SearchResultsColumns.LICENSES) > 0 Then
      columnList.Add(Licenses)
    End If

    If (order And SearchResultsColumns.MediaTypeId) > 0 Then
      columnList.Add(MediaTypeId)
    End If

    ' NumberDownloads and NumberViews add column names here; SearchResultsOrder has the same texts as
    ' sort keys.
    If (order And SearchResultsColumns.NumberDownloads) > 0 Then
      columnList.Add(NbDownloads)
    End If

    If (order And SearchResultsColumns.NumberViews) > 0 Then
      columnList.Add(NbViews)
    End If

    ' The entity names RepresentiveCategory and RepresentiveCategoryHierarchy map to the cat1
    ' columns, and ConceptualCategory to cat2.
    If (order And SearchResultsColumns.RepresentiveCategory) > 0 Then
      columnList.Add(Cat1)
    End If

    If (order And SearchResultsColumns.RepresentiveCategoryHierarchy) > 0 Then
      columnList.Add(Cat1Hierarchy)
    End If

    ' Within each sized thumbnail block the names are appended height, url, width, and the 110
    ' block comes before the 30 and 400 blocks, so the output lists them in that order.
    If (order And SearchResultsColumns.Thumbnail110Height) > 0 Then
      columnList.Add(Thumbnail110Height)
    End If

    If (order And SearchResultsColumns.Thumbnail110Url) > 0 Then
      columnList.Add(Thumbnail110Url)
    End If

    If (order And SearchResultsColumns.Thumbnail110Width) > 0 Then
      columnList.Add(Thumbnail110Width)
    End If

    If (order And SearchResultsColumns.Thumbnail30Height) > 0 Then
      columnList.Add(Thumbnail30Height)
    End If

    If (order And SearchResultsColumns.Thumbnail30Url) > 0 Then
      columnList.Add(Thumbnail30Url)
    End If

    If (order And SearchResultsColumns.Thumbnail30Width) > 0 Then
      columnList.Add(Thumbnail30Width)
    End If

    If (order And SearchResultsColumns.Thumbnail400Height) > 0 Then
      columnList.Add(Thumbnail400Height)
    End If

    If (order And SearchResultsColumns.Thumbnail400Url) > 0 Then
      columnList.Add(Thumbnail400Url)
    End If

    If (order And SearchResultsColumns.Thumbnail400Width) > 0 Then
      columnList.Add(Thumbnail400Width)
    End If

    ' The unsized thumbnail columns follow all the sized ones and are tested height, html tag,
    ' url, width.
    If (order And SearchResultsColumns.ThumbnailHeight) > 0 Then
      columnList.Add(ThumbnailHeight)
    End If

    If (order And SearchResultsColumns.ThumbnailHtmlTag) > 0 Then
      columnList.Add(ThumbnailHtmlTag)
    End If

    If (order And SearchResultsColumns.ThumbnailUrl) > 0 Then
      columnList.Add(ThumbnailUrl)
    End If

    If (order And SearchResultsColumns.ThumbnailWidth) > 0 Then
      columnList.Add(ThumbnailWidth)
    End If

    ' TITLE is tested last, so when it is set its name is always the final entry.
    If (order And SearchResultsColumns.TITLE) > 0 Then
      columnList.Add(Title)
    End If


    ' ToArray gives the caller its own array, and the list is not kept between calls.
    Return columnList.ToArray()

  End Function


  ''' <summary>
  ''' Not read by FromEntityColumns, which writes the same text directly when it starts the list.
  ''' </summary>
  Public Shared ReadOnly Property NbResults As String
    Get
      Return "nb_results"
    End Get
  End Property


  Public Shared ReadOnly Property Id As String
    Get
      Return "id"
    End Get
  End Property

  Public Shared ReadOnly Property Title As String
    Get
      Return "title"
    End Get
  End Property

  Public Shared ReadOnly Property CreatorName As String
    Get
      Return "creator_name"
    End Get
  End Property

  Public Shared ReadOnly Property CreatorId As String
    Get
      Return "creator_id"
    End Get
  End Property

  Public Shared ReadOnly Property ThumbnailUrl As String
    Get
      Return "thumbnail_url"
    End Get
  End Property

  Public Shared ReadOnly Property ThumbnailHtmlTag As String
    Get
      Return "thumbnail_html_tag"
    End Get
  End Property

  Public Shared ReadOnly Property ThumbnailWidth As String
    Get
      Return "thumbnail_width"
    End Get
  End Property

  Public Shared ReadOnly Property ThumbnailHeight As String
    Get
      Return "thumbnail_height"
    End Get
  End Property

  Public Shared ReadOnly Property AffiliationLink As String
    Get
      Return "affiliation_link"
    End Get
  End Property

  ''' <summary>
  ''' The sizes in these names, 30, 110 and 400, match the values of SearchThumbnailSize's Size30,
  ''' Size110 and Size400.
  ''' </summary>
  Public Shared ReadOnly Property Thumbnail30Url As String
    Get
      Return "thumbnail_30_url"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail30Width As String
    Get
      Return "thumbnail_30_width"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail30Height As String
    Get
      Return "thumbnail_30_height"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail110Url As String
    Get
      Return "thumbnail_110_url"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail110Width As String
    Get
      Return "thumbnail_110_width"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail110Height As String
    Get
      Return "thumbnail_110_height"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail400Url As String
    Get
      Return "thumbnail_400_url"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail400Width As String
    Get
      Return "thumbnail_400_width"
    End Get
  End Property

  Public Shared ReadOnly Property Thumbnail400Height As String
    Get
      Return "thumbnail_400_height"
    End Get
  End Property

  Public Shared ReadOnly Property FlvUrl As String
    Get
      Return "flv_url"
    End Get
  End Property

  Public Shared ReadOnly Property MediaTypeId As String
    Get
      Return "media_type_id"
    End Get
  End Property

  ''' <summary>
  ''' Filled by the RepresentiveCategory flag, not by a flag named CAT1.
  ''' </summary>
  Public Shared ReadOnly Property Cat1 As String
    Get
      Return "cat1"
    End Get
  End Property

  Public Shared ReadOnly Property Cat1Hierarchy As String
    Get
      Return "cat1_hierarchy"
    End Get
  End Property

  Public Shared ReadOnly Property Cat2 As String
    Get
      Return "cat2"
    End Get
  End Property

  Public Shared ReadOnly Property Cat2Hierarchy As String
    Get
      Return "cat2_hierarchy"
    End Get
  End Property

  Public Shared ReadOnly Property NbViews As String
    Get
      Return "nb_views"
    End Get
  End Property

  Public Shared ReadOnly Property NbDownloads As String
    Get
      Return "nb_downloads"
    End Get
  End Property

  Public Shared ReadOnly Property CreationDate As String
    Get
      Return "creation_date"
    End Get
  End Property

  Public Shared ReadOnly Property Keywords As String
    Get
      Return "keywords"
    End Get
  End Property

  Public Shared ReadOnly Property Licenses As String
    Get
      Return "licenses"
    End Get
  End Property

  Public Shared ReadOnly Property AvailableForSubscription As String
    Get
      Return "available_for_subscription"
    End Get
  End Property

End Class
End Namespace
