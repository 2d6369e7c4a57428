/*
 * Static helpers convert DateTime values between UTC and either a named system time zone or the
 * machine's local zone. The two named-zone overloads return DateTime.MinValue unchanged, treating
 * it as "no date", and never look up the zone in that case.
 */
using System;

namespace MelreTor.ViewModels.Helper {
    public class Utility {
        public static DateTime ConvertDateTimeFromLocalTimeZoneToUTC(DateTime date, string timeZone) {
            if (date != DateTime.MinValue) {
                // FindSystemTimeZoneById throws when the id is not a zone known on this machine.
                TimeZoneInfo sourceTimeZone = TimeZoneInfo.FindSystemTimeZoneById(timeZone);
                // Setting Kind to Unspecified makes ConvertTimeToUtc read the value as wall-clock
                // time in the source zone. A Local or Utc kind that disagrees with that zone would
                // make it throw.
                return TimeZoneInfo.ConvertTimeToUtc(DateTime.SpecifyKind(date, DateTimeKind.Unspecified), sourceTimeZone);
            }            
            return DateTime.MinValue;
        }

        public static DateTime ConvertDateTimeFromUTCToLocalTimeZone(DateTime date, string timeZone) {
            if (date != DateTime.MinValue) {
                TimeZoneInfo destinationTimeZone = TimeZoneInfo.FindSystemTimeZoneById(timeZone);
                return TimeZoneInfo.ConvertTimeFromUtc(date, destinationTimeZone);
            }
            return DateTime.MinValue;
        }

        /// <summary>
        /// This overload goes by the value's Kind: Local and Unspecified values are both read as
        /// machine-local time.
        /// </summary>
        public static DateTime ConvertDateTimeFromLocalTimeZoneToUTC(DateTime date) {    
            return TimeZoneInfo.ConvertTimeToUtc(date);
        }

        public static DateTime ConvertDateTimeFromUTCToLocalTimeZone(DateTime date) {
            return TimeZoneInfo.ConvertTimeFromUtc(date, TimeZoneInfo.Local);
        }
    }
}
