''' <summary>
''' Supplies shared string values for reading a .pptx package: entry paths inside the zip archive,
''' markers for finding tagged data in raw XML text, slide-type and layout names, and pairs of
''' display text and identifiers for settings. Each marker reproduces an attribute run such as
''' name="SLIDEID" val=, so the text right after a match is where that attribute's quoted value
''' begins. The module also holds one mutable dictionary, slideXML, which every part of the assembly
''' shares.
''' </summary>
Module CommonVariables
    ''' <summary>
    ''' The leading dot is part of the value, so it matches an extension written as ".pptx" and not
    ''' "pptx".
    ''' </summary>
    Public supportedExtension As String = ".pptx"
    ''' <summary>
    ''' Entry names inside the zip package use forward slashes and have no leading slash; this path
    ''' always points at the first slide.
    ''' </summary>
    Public metaDataSlidePath As String = "ppt/slides/slide1.xml"
    Public presentationMetaDataFile As String = "ppt/presentation.xml"
    Public appMetaDataFile As String = "docProps/app.xml"
    ''' <summary>
    ''' The doubled quotes give one quote character each, so the text is name="SessionQuestionData"
    ''' descr=; a match ends just before the value's opening quote.
    ''' </summary>
    Public sessionQuestionData As String = "name=""SessionQuestionData"" descr="
    Public sessionAnswerData As String = "name=""SessionAnswerData"" descr="
    Public sessionResponseData As String = "name=""SessionResponseData"" descr="
    Public sessionPresentationSettingsData As String = "name=""SessionPresentationSettingsData"" descr="
    Public sessionSlideSettingsData As String = "name=""SessionSlideSettingsData"" descr="
    ''' <summary>
    ''' The variable name says ParticipantList but the marker text is SessionParticipantData, the
    ''' same name as sessionParticipantListData_TagName below.
    ''' </summary>
    Public sessionParticipantListData As String = "name=""SessionParticipantData"" descr="
    Public msiDataString As String = "name=""MSI"" descr="
    Public strQAQSlide As String = "Q&A_QSlide"
    Public strRatingSlide As String = "RatingSlide"
    Public strRankingSlide As String = "RankingSlide"
    Public strMultiVoteSlide As String = "MultiVoteSlide"
    Public strFocusSlide As String = "FocusSlide"
    Public strTextingSlide As String = "TextingSlide"
    Public strSignInSlide As String = "SignInSlide"
    Public strDataFilterSlide As String = "DataSlicingSlide"


    ''' <summary>
    ''' A second set of slide-type labels alongside the str-prefixed names above; the two sets use
    ''' different wording for the same kinds, for example "RatingSlide" and "EZVoteRating".
    ''' </summary>
    Public EZVoteSingleResponse As String = "EZVoteSingleResponse"
    Public EZVoteMultiResponse As String = "EZVoteMultiResponse"
    Public EZVoteFocusSelection As String = "EZVoteFocusSelection"
    Public EZVoteRanking As String = "EZVoteRanking"
    Public EZVoteRating As String = "EZVoteRating"
    Public EZVoteFilteredByQuestion As String = "EZVoteFilteredByQuestion"
    Public EZVoteUnknown As String = "EZVoteUnknown"

    ''' <summary>
    ''' Prefix only: a full tag entry name is formed by appending a number and the extension, in the
    ''' same form as the slidePath example below.
    ''' </summary>
    Public slideTagFilePath As String = "ppt/tags/tag"
    ''' <summary>
    ''' Tag files use val= rather than the descr= used by the session markers above.
    ''' </summary>
    Public slideTagFileSlideNameTag As String = "name=""SLIDENAME"" val="
    Public slideTagFileSlideIDTag As String = "name=""SLIDEID"" val="
    ''' <summary>
    ''' Prefix for a slide's relationships entry; by the package convention, slide 3's entry is
    ''' ppt/slides/_rels/slide3.xml.rels.
    ''' </summary>
    Public slideRelFilePath As String = "ppt/slides/_rels/slide"
    Public slideLayoutFilesPath As String = "ppt/slideLayouts/"
    ''' <summary>
    ''' Relationship targets are relative, such as ../slideLayouts/slideLayout2.xml, so this
    ''' substring has no "ppt" prefix.
    ''' </summary>
    Public slideRelLayoutTargetTag As String = "/slideLayouts/"

    Public powerPointTitleAndContent As String = "PowerPointTitleAndContent"
    Public powerPointUnknown As String = "PowerPointUnknown"
    Public powerPointTwoContent As String = "PowerPointTwoContent"

    Public powerPointComparison As String = "PowerPointComparison"
    Public powerPointContentWithCaption As String = "PowerPointContentWithCaption"
    Public powerPointTitleAndText As String = "PowerPointTitleAndText"
    ''' <summary>
    ''' These numbers follow the layout order of PowerPoint's default master (2 Title and Content, 4
    ''' Two Content, 5 Comparison, 8 Content with Caption); title-and-text and unknown have no file
    ''' name here.
    ''' </summary>
    Public powerPointTitleAndContentSlideLayoutFileName As String = "slideLayout2.xml"
    Public powerPointTwoContentSlideLayoutFileName As String = "slideLayout4.xml"
    Public powerPointComparisonSlideLayoutFileName As String = "slideLayout5.xml"
    Public powerPointContentWithCaptionSlideLayoutFileName As String = "slideLayout8.xml"
    Public slidePath As String = "ppt/slides/slide" 'example: ppt/slides/slide8.xml
    ''' <summary>
    ''' DrawingML auto-numbering scheme names: A., B. for alphaUcPeriod; a., b. for alphaLcPeriod;
    ''' a), b) for alphaLcParenR.
    ''' </summary>
    Public alphaUcPeriod As String = "alphaUcPeriod"
    Public alphaLcPeriod As String = "alphaLcPeriod"
    Public alphaLcParenR As String = "alphaLcParenR"
    ''' <summary>
    ''' Being a module field, a single dictionary is shared by every caller and keeps its entries
    ''' until they are removed; calling Add with a key already present throws.
    ''' </summary>
    Public slideXML As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' The paired markers let one slide name a source question slide and up to two filtering
    ''' questions, each with its own answer ID.
    ''' </summary>
    Public filterSlideTagSourceID As String = "name=""FILTEREDQUESTIONSLIDEID"" val="
    Public filterOneSlideByTag As String = "name=""FILTEREDBYQUESTIONSLIDEID"" val="
    Public filterTwoSlideByTag As String = "name=""FILTEREDBYQUESTION2SLIDEID"" val="
    Public filterOneAnswer As String = "name=""FILTEREDBYANSWERID"" val="
    Public filterTwoAnswer As String = "name=""FILTEREDBYANSWER2ID"" val="
    Public EZVoteIndividualScores As String = "EZVoteIndividualScores"
    Public strLeadingParticipantsSlide As String = "LeadingParticipants_Slide"
    Public EZVoteFastestResponder As String = "EZVoteFastestResponder"
    Public strFastestResponder_Slide As String = "FastestResponder_Slide"
    Public EZVoteTeamScores As String = "EZVoteTeamScores"
    Public strTeamScoringSlide As String = "TeamScoring_Slide"
    Public EZVoteTexting As String = "EZVoteTexting"
    ''' <summary>
    ''' Each setting comes as a pair: display text with spaces, such as "Voting pads only", and a
    ''' compact identifier, such as "VotingPadsOnly".
    ''' </summary>
    Public strVotingPads_tmStng As String = "Voting pads only"
    Public VotingPadsOnly_tmStng As String = "VotingPadsOnly"
    Public strAllPadsInParticipantList_tmStng As String = "All pads"
    Public AllAllPadsInParticipantList_tmStng As String = "AllPadsInParticipantList"
    Public strQuestionSlide_tmStng As String = "Question Slide"
    Public Question_tmStng As String = "Question"
    Public strParticipantList_tmStng As String = "Participant List"
    Public ParticipantList_tmStng As String = "ParticipantList"
    Public strTeamColorUserDefined As String = "User Defined"
    Public strTeamColorPowerPointColorScheme As String = "Use PowerPoint Color Scheme"
    Public EZVoteCompareResponses As String = "EZVoteCompareResponses"
    Public strComparingResponsesSlide As String = "ComparingResponsesSlide"
    ''' <summary>
    ''' Same text as slideTagFileSlideNameTag, so both match the same SLIDENAME attribute.
    ''' </summary>
    Public compareResponsesSlideNameTag As String = "name=""SLIDENAME"" val="
    Public ComparingQuestionSlideIdTag As String = "name=""COMPARINGQUESTIONSLIDEID"" val="
    Public ComparedByQuestionSlideIdTag As String = "name=""COMPAREDBYQUESTIONSLIDEID"" val="
    Public EZVoteSignIn As String = "EZVoteSignIn"

    ''' <summary>
    ''' Bare names found inside the session markers above, without quotes or descr=;
    ''' teamNameData_TagName has no matching marker in this module.
    ''' </summary>
    Public sessionQuestionData_TagName As String = "SessionQuestionData"
    Public sessionAnswerData_TagName As String = "SessionAnswerData"
    Public sessionResponseData_TagName As String = "SessionResponseData"
    Public sessionPresentationSettingsData_TagName As String = "SessionPresentationSettingsData"
    Public sessionSlideSettingsData_TagName As String = "SessionSlideSettingsData"
    Public sessionParticipantListData_TagName As String = "SessionParticipantData"
    Public teamNameData_TagName As String = "TeamNamesData"
End Module
