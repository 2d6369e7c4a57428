/*
 * Describes one slide of a template and is the element type of TemplateUploadViewModel.Slides. It
 * holds identity and ordering, integer references to other slides by ordinal, scoring and team
 * options, polling and response modes as plain ints, voting limits, media as URLs or inline
 * Base64, the owning template, subscription and user, questions, blocked participants and a
 * report-exclusion flag.
 */
using System;
using System.Collections.Generic;

namespace MelreTor.ViewModels.Template
{
    public class SlideViewModel
    {
        public int SlideId { get; set; }
        public string URL { get; set; }
        public int SlideOrdinal { get; set; }
        public string SlideType { get; set; }
        /// <summary>
        /// Each of these ordinal references is a plain int that reads 0 when unset, and nothing in
        /// this class checks it against another slide's SlideOrdinal.
        /// </summary>
        public int FilterSlideOrdinal { get; set; }
        public int FilteredSlideOrdinal { get; set; }
        public int FilterAnswerOrdinal { get; set; }
        public int CompareSlide1Ordinal { get; set; }
        public int CompareSlide2Ordinal { get; set; }
        public int ResponseSourceSlideOrdinal { get; set; }
        public string TeamAssignmentType { get; set; }
        public int ScoringDecimalPlaces { get; set; }
        public int TeamQuestionOrdinal { get; set; }
        public string ScoringType { get; set; }
        public string MasterSlideKey { get; set; }
        public string MediaAssetKey { get; set; }
        public int PollingDisposition { get; set; }
        public int ResponseCollection { get; set; }
        /// <summary>
        /// Image and video can each travel inline as a Base64 string beside the URL field, with the
        /// matching type string describing the payload.
        /// </summary>
        public string ImageBase64 { get; set; }
        public string ImageType { get; set; }
        public bool IsMultiVote { get; set; }
        public bool IsMustVote { get; set; }
        public bool IsVideoSlide { get; set; }
        public string VideoURL { get; set; }
        public string VideoBase64 { get; set; }
        public string VideoType { get; set; }
        public int MaxParticipantResponse { get; set; }
        public string MaxParticipantResponseType { get; set; }
        public bool AllowRepeatSelection { get; set; }
        public AspectRatio AspectRatio { get; set; }
        public int TemplateId { get; set; }
        public int SubscriptionId { get; set; }
        public string UserId { get; set; }
        public DateTime LastModifiedDate { get; set; }
        public List<QuestionViewModel> Questions { get; set; }
        /// <summary>
        /// Participants are listed as strings, unlike the integer ids elsewhere in this class.
        /// </summary>
        public List<string> BlockedParticipants { get; set; }
        public bool ExcludeFromReport { get; set; }
    }
}
