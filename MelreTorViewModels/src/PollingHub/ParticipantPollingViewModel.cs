/*
 * Public fields, not properties, carry one participant's polling exchange. They include session,
 * participant and list ids, a token, the chosen answer ordinal, the weighted response, slide ids
 * and the repeat increment. ResponseDate is nullable, so a response time can be absent.
 */
using System;

namespace MelreTor.ViewModels.PollingHub
{
    public class ParticipantPollingViewModel
    {

        public string AccessKey;

        public int PollingDataId;

        public int PollingParticipantId;

        public int TemplateId;

        public int ParticipantListId;

        public string PollingToken;

        public string Message;

        public int AnswerOrdinal;
        
        public int SlideId;

        public bool IsProjectorView;

        public int WeightedResponse;

        public string HashString;

        public int PolledSlideId;

        public int CurrentRepeatIncrement;

        public DateTime? ResponseDate;
    }
}
