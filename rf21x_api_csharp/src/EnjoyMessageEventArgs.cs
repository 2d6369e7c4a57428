/*
 * Event data for one received message: its RF21xMessageType, a quiz type, a keypad id, a key time,
 * a HID serial string and a data string. Each is a plain read-write property over a private field,
 * with no validation.
 */
using System;
using static rf21x_api_csharp.Enums;

namespace rf21x_api_csharp
{
    public class EnjoyMessageEventArgs :EventArgs
    {
        /// <summary>
        /// Both strings start as string.Empty, so an unset HIDSN or Data reads as empty, not null.
        /// </summary>
        private string hidSN = string.Empty;
        private string data = string.Empty;
        /// <summary>
        /// Unset, messageType holds the enum's zero value, and the numeric fields below hold 0.
        /// </summary>
        private RF21xMessageType messageType;
        private int quizType;
        private int keypadId;
        private long keyTime;

        public RF21xMessageType MessageType
        {
            get { return this.messageType; }
            set { this.messageType = value; }
        }
        public int QuizType
        {
            get { return this.quizType; }
            set { this.quizType = value; }
        }

        public int KeypadId
        {
            get { return this.keypadId; }
            set { this.keypadId = value; }
        }
        public string HIDSN
        {
            get { return this.hidSN; }
            set { this.hidSN = value; }
        }
        public string Data
        {
            get { return this.data; }
            set { this.data = value; }
        }
        public long KeyTime
        {
            get { return this.keyTime; }
            set { this.keyTime = value; }
        }
    }
}
