/*
 * Holds the ids of the template, playlist and participant list used to start a polling session.
 */
using System.ComponentModel.DataAnnotations;
using System.Web;

namespace MelreTor.ViewModels.Polling
{
    public class PollingStartViewModel
    {
        public int templateId { get; set; }
        public int playlistId { get; set; }
        public int participantListId { get; set; }
    }
}
