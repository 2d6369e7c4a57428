/*
 * Gives the full description of one template slide for the polling hub, as public fields. These
 * cover id, URL, ordinal and type, and ordinals tied to filtering, comparison and response
 * sourcing. Team and scoring settings, media and master-slide keys and base64 image data follow.
 * Polling and chart state and the slide's questions complete it.
 */
using System;
using System.Collections.Generic;
using static MelreTor.ViewModels.Template.AspectRatio;

namespace MelreTor.ViewModels.PollingHub
{
    public class TemplateSlideViewModel
    {
        public int SlideId;
        public string URL;
        public int SlideOrdinal;
        public string SlideType;
        public int FilterSlideOrdinal;
        public int FilteredSlideOrdinal;
        public int FilterAnswerOrdinal;
        public int CompareSlide1Ordinal;
        public int CompareSlide2Ordinal;
        public int ResponseSourceSlideOrdinal;
        public string TeamAssignmentType;
        public int ScoringDecimalPlaces;
        public int TeamQuestionOrdinal;
        public string ScoringType;
        public string MediaAssetKey;
        public string MasterSlideKey;
        public int PollingDisposition;
        public int ResponseCollection;
        public string ImageBase64;
        public string ImageType;
        /// <summary>
        /// IsOnlySlide, IsLastSlide, SlideOrdinal and TotalSlidesInTemplate are separate fields,
        /// and nothing here keeps them consistent with each other.
        /// </summary>
        public bool IsOnlySlide;
        public bool IsLastSlide;
        public bool IsBeingPolled;
        public bool IsChartShown;
        /// <summary>
        /// Null until assigned; like Questions, it gets no initializer here.
        /// </summary>
        public Dictionary<int, int> ChartData;
        public int ChartType;
        public int AnswerOptions;        
        public int PolledSlideId;
        public int TotalSlidesInTemplate;
        public DateTime LastModifiedDate;
        public bool IsMultiVote;
        public bool IsMustVote;        


        public List<QuestionViewModel> Questions;
    }
}
