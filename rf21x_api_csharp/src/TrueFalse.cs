/*
 * Starts and stops a Qt_JudgeOrVote quiz through rf21x_api_Base, whose static fields hold the last
 * started quiz. A fresh Start copies the settings into rf21x_api_Base.trueFalse, then picks the
 * parameter pair from TrueFalseMode, stores it and sends it. Other modes replay the stored quiz,
 * running a fresh start first if none is stored. Stop calls StopQuiz on a new base object and
 * reads no instance state.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 是非
    /// </summary>
    public class TrueFalse : Question
    {
        #region 属性
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        public Enums.StartMode StartMode
        {
            get { return startModeObj; }
            set { this.startModeObj = value; }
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
        //判断投票类型
        private Enums.TrueFalseMode trueFalseModeObj = Enums.TrueFalseMode.YesNo;
        /// <summary>
        /// Defaults to YesNo, so a fresh Start on a new instance sends Qt_JudgeOrVote 2,13.
        /// </summary>
        public Enums.TrueFalseMode TrueFalseMode
        {
            get { return trueFalseModeObj; }
            set { this.trueFalseModeObj = value; }
        }
        #endregion
        /// <summary>
        /// 开始
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            // Declared outside the try so the single return after the catch can use it.
            bool result = false;
            try
            {
               
                //job:call specific api
                rf21x_api_Base trueOrFalseBase = new rf21x_api_Base();
                // Only StartAfresh sends a new quiz; other modes replay the shared stored quiz,
                // which may come from another question class.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    // Stored name equals the literal sent, so ToString() on resume yields the same
                    // "Qt_JudgeOrVote".
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.Qt_JudgeOrVote;
                    rf21x_api_Base.questionType = Enums.QuestionType.TrueFalse;

                    // ModifyMode and SecracyMode are copied onto the stored instance but do not
                    // change the pair sent below.
                    rf21x_api_Base.trueFalse = new TrueFalse();

                    rf21x_api_Base.trueFalse.StartMode = this.StartMode;
                    rf21x_api_Base.trueFalse.ModifyMode = this.ModifyMode;
                    rf21x_api_Base.trueFalse.SecracyMode = this.SecracyMode;

                    rf21x_api_Base.trueFalse.TrueFalseMode = this.TrueFalseMode;

                    // startMode is set before the mode branches, so it is stored even if StartQuiz
                    // throws.
                    rf21x_api_Base.startMode = this.StartMode;
                    // Parameter pairs per mode: TrueFalse 2,12; YesNo 2,13; YesNoAbstain 3,13.
                    // Each pair is stored before sending so a resume repeats it.
                    if (this.TrueFalseMode == Enums.TrueFalseMode.TrueFalse)
                    {
                        // Each pair is stored before the call, so a false or thrown StartQuiz
                        // still leaves this pair for a later resume.
                        rf21x_api_Base.lastQuizParam1 = 2;
                        rf21x_api_Base.lastQuizParam2 = 12;

                        result = trueOrFalseBase.StartQuiz("Qt_JudgeOrVote", 2, 12);
                    }
                    else if (this.TrueFalseMode == Enums.TrueFalseMode.YesNo)
                    {
                        rf21x_api_Base.lastQuizParam1 = 2;
                        rf21x_api_Base.lastQuizParam2 = 13;

                        result = trueOrFalseBase.StartQuiz("Qt_JudgeOrVote", 2, 13);
                    }
                    else if (this.TrueFalseMode == Enums.TrueFalseMode.YesNoAbstain)
                    {
                        // YesNoAbstain is the only mode that sends 3 as the first parameter;
                        // switching from YesNo to YesNoAbstain changes 2,13 to 3,13.
                        rf21x_api_Base.lastQuizParam1 = 3;
                        rf21x_api_Base.lastQuizParam2 = 13;

                        result = trueOrFalseBase.StartQuiz("Qt_JudgeOrVote", 3, 13);
                    }
                    else
                    {
                        // Reached only by a value outside the enum, such as 0; it falls back to
                        // the TrueFalse pair 2,12.
                        rf21x_api_Base.lastQuizParam1 = 2;
                        rf21x_api_Base.lastQuizParam2 = 12;

                        result = trueOrFalseBase.StartQuiz("Qt_JudgeOrVote", 2, 12);
                    }
                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // Nothing stored to resume: start afresh, restore the mode; the inner
                        // result is returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // Recurses one level, because the inner call takes the StartAfresh branch.
                        // If it throws, the restore below is skipped and StartMode stays
                        // StartAfresh.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Overwrites the StartAfresh stored by the inner call, so the shared
                        // startMode reports the caller's mode.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        // Replays the stored type name and pair. After a fresh YesNo start this
                        // sends Qt_JudgeOrVote 2,13 again, whatever TrueFalseMode now holds.
                        result = trueOrFalseBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
                    }
                }

            }
            catch (Exception ex)
            {
                // "throw ex" resets the stack trace.
                throw ex;
            }

            // Returns false only when StartQuiz or the inner Start returned false; exceptions
            // leave through the catch instead.
            return result;
        }

        /// <summary>
        /// 停止
        /// </summary>
        /// <returns></returns>
        public bool Stop()
        {
            try
            {
                rf21x_api_Base trueOrFalseBase = new rf21x_api_Base();
                return trueOrFalseBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
