/*
 * Voting options: non-voter handling, a rule string, a hybrid flag and a participant count held as
 * a double.
 */
namespace MelreTor.ViewModels.Setting
{
    public class TownVoteSettingsViewModel
    {
        public bool IgnoreNonVoters { get; set; }
        public string VotingRule { get; set; } = string.Empty;
        public double ParticipantsCount { get; set; }
        public bool IsHybridSession { get; set; }
    }
}
