/*
 * Starts and stops a QT_Number quiz for Sequence settings through rf21x_api_Base, whose static
 * fields hold the last started quiz. A fresh Start copies the settings into
 * rf21x_api_Base.sequence and limits OptionalN to 1..10 with a fallback of 9. It then stores
 * QT_Number with that count and 1, and sends the same. Other modes replay the stored quiz, doing a
 * fresh start first if none is stored. Stop calls StopQuiz on a new base object.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 排序
    /// </summary>
    public class Sequence:Question
    {
        #region 排序属性
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        public Enums.StartMode StartMode
        {
            get { return startModeObj; }
            set { this.startModeObj = value; }
        }

        //less enabled
        private Enums.LessEnabled lessEnabledObj;
        public Enums.LessEnabled LessEnabled
        {
            get { return lessEnabledObj; }
            set { this.lessEnabledObj = value; }
        }

        //修改
        private Enums.ModifyMode modifyModeObj = Enums.ModifyMode.Modifiable;
        public Enums.ModifyMode ModifyMode
        {
            get { return modifyModeObj; }
            set { this.modifyModeObj = value; }
        }

        //密级模式
        private Enums.SecrecyMode secracyModeObj = Enums.SecrecyMode.Classified;
        public Enums.SecrecyMode SecracyMode
        {
            get { return secracyModeObj; }
            set { this.secracyModeObj = value; }
        }

        //选项模式
        private Enums.OptionsMode optionsModeObj = Enums.OptionsMode.Number;
        public Enums.OptionsMode OptionsMode
        {
            get { return optionsModeObj; }
            set { this.optionsModeObj = value; }
        }

        //选择选项N
        private int optionalNObj = 9;
        /// <summary>
        /// Defaults to 9, which is also the fallback Start uses, so the default and an out-of-range
        /// value send the same count.
        /// </summary>
        public int OptionalN
        {
            get { return optionalNObj; }
            set { this.optionalNObj = value; }
        }

        //选项数量
        private int optionalCountObj = 1;
        /// <summary>
        /// Defaults to 1 and is copied onto the stored Sequence, but Start sends 1 as the second
        /// parameter regardless; OptionalCount = 3 still sends QT_Number n,1.
        /// </summary>
        public int OptionalCount
        {
            get { return optionalCountObj; }
            set { this.optionalCountObj = value; }
        } 
        #endregion
        /// <summary>
        /// 开始
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            // Fallback used when OptionalN is outside 1..10; OptionalN = 12 sends 9, OptionalN = 5
            // sends 5.
            int numberTmp = 9;
            try
            {
                bool result = false;

                //job:call specific api
                rf21x_api_Base sequenceBase = new rf21x_api_Base();
                // Only StartAfresh takes this branch. Any other StartMode resumes the last quiz
                // stored by any question class, since rf21x_api_Base's fields are static.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    // Stored as QT_Number, as sent, so a resume replays the same quiz
                    // with the same two parameters.
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Number;
                    rf21x_api_Base.questionType = Enums.QuestionType.Sequence;

                    rf21x_api_Base.sequence = new Sequence();
                    rf21x_api_Base.sequence.LessEnabled = this.LessEnabled;
                    rf21x_api_Base.sequence.StartMode = this.StartMode;
                    rf21x_api_Base.sequence.ModifyMode = this.ModifyMode;
                    rf21x_api_Base.sequence.SecracyMode = this.SecracyMode;
                    rf21x_api_Base.sequence.OptionalCount = this.OptionalCount;
                    rf21x_api_Base.sequence.OptionalN = this.OptionalN;
                    rf21x_api_Base.sequence.OptionsMode = this.OptionsMode;

                    // The check is inclusive: OptionalN = 10 is sent as 10, while OptionalN = 0 or
                    // -3 becomes 9.
                    if (this.OptionalN >= 1 && this.OptionalN <= 10)
                    {
                        numberTmp = this.OptionalN;
                    }

                    rf21x_api_Base.lastQuizParam1 = numberTmp;
                    // Second parameter is fixed at 1 both when stored and when sent.
                    rf21x_api_Base.lastQuizParam2 = 1;

                    rf21x_api_Base.startMode = this.StartMode;
                    // The stored state is already written, so a false result or an exception still
                    // leaves this quiz as the one a resume will replay.
                    result = sequenceBase.StartQuiz("QT_Number", numberTmp, 1);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // Nothing stored: start afresh, restore the mode; the inner result is
                        // returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // The inner call takes the StartAfresh branch, so this recurses one level
                        // only; an exception there skips restoring StartMode.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Overwrites the StartAfresh stored by the inner call, leaving the shared
                        // startMode equal to the caller's mode.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        // quizType.ToString() is passed as the quiz name. A resume therefore sends
                        // the same text as the fresh call only while the enum member name equals
                        // that literal, as QT_Number does.
                        result = sequenceBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // "throw ex" resets the stack trace.
                throw ex;
            }
        }
        /// <summary>
        /// 停止
        /// </summary>
        /// <returns></returns>
        public  bool Stop()
        {
            try
            {
                rf21x_api_Base sequenceBase = new rf21x_api_Base();
                return sequenceBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
