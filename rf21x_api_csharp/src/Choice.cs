/*
 * Starts and stops a choice quiz on the RF21x device through rf21x_api_Base, with the quiz
 * settings held as properties. Start either begins a fresh quiz or resumes one. A fresh start
 * records the quiz type, the parameters and a snapshot of these settings in static fields on
 * rf21x_api_Base, and a resume replays those stored values. Stop ends the quiz. Because that state
 * is static, every Choice instance shares it, and a fresh start must have happened before a resume
 * has anything to replay.
 */
using System;
using rf21x_api_csharp;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 选择
    /// </summary>
    public class Choice:Question
    {
        #region 选择题属性
        //作答模式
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
        private Enums.OptionsMode optionModeObj = Enums.OptionsMode.Number;
        public Enums.OptionsMode OptionMode
        {
            get { return optionModeObj; }
            set { this.optionModeObj = value; }
        }

        //最大选项数
        private int maxOptionObj = 1;
        public int MaxOption
        {
            get { return maxOptionObj; }
            set { this.maxOptionObj = value; }
        }

        //选择选项N
        private int optionalNObj = 1;
        public int OptionalN
        {
            get { return optionalNObj; }
            set { this.optionalNObj = value; }
        }

        //选项数量
        private int optionsObj = 9;
        public int Options
        {
            get { return optionsObj; }
            set { this.optionsObj = value; }
        }
        #endregion


        /// <summary>
        /// start this quiz
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            // Fallback count of 9, sent whenever Options falls outside 1 to 10.
            int numberTmp = 9;
            try
            {
                bool result = false;

                //judge and call specific api 
                rf21x_api_Base choiceBase = new rf21x_api_Base();
                // Only StartAfresh takes this branch; Continues and Resubmit both go to the resume
                // branch below.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    // Records the quiz type and parameters that are sent below, so a later resume
                    // replays the same start.
                    rf21x_api_Base.quizType = this.OptionalN == 1 ? Enums.RF21xQuizType.QT_Single : Enums.RF21xQuizType.QT_Number;
                    rf21x_api_Base.questionType = Enums.QuestionType.Choices;

                    // The new Choice holds value copies of the settings, so later changes to this
                    // instance do not alter what a resume replays.
                    rf21x_api_Base.choices = new Choice();

                    rf21x_api_Base.choices.LessEnabled = this.LessEnabled;
                    rf21x_api_Base.choices.Options = this.Options;
                    rf21x_api_Base.choices.ModifyMode = this.ModifyMode;
                    rf21x_api_Base.choices.OptionMode = this.OptionMode;
                    rf21x_api_Base.choices.OptionalN = this.OptionalN;
                    rf21x_api_Base.choices.StartMode = this.StartMode;

                    // Options = 4 gives numberTmp 4, while Options = 15 or 0 keeps 9.
                    if (this.Options >= 1 && this.Options <= 10)
                    {
                        numberTmp = this.Options;
                    }

                    // With OptionalN = 1 and Options = 4, this stores 4 and the call below is
                    // StartQuiz("QT_Single", 4, 0); any other OptionalN stores 0 and sends
                    // StartQuiz("QT_Number", 0, 0).
                    rf21x_api_Base.lastQuizParam1 = this.OptionalN == 1 ? numberTmp : 0;
                    rf21x_api_Base.lastQuizParam2 = 0;

                    rf21x_api_Base.startMode = this.StartMode;
                    if (rf21x_api_Base.choices.OptionalN == 1)
                    {
                        result = choiceBase.StartQuiz("QT_Single", numberTmp, 0);
                    }
                    else
                    {
                        result = choiceBase.StartQuiz("QT_Number", 0, 0);
                    }

                }
                else
                {
                    // Either value means no fresh start has recorded a quiz to replay.
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // No stored quiz to resume: start afresh once, then restore the caller's
                        // mode. The recursive call's result is returned.
                        Enums.StartMode tmp = this.StartMode;
                        // Forcing StartAfresh before the recursive call sends it down the first
                        // branch, so the recursion goes only one level deep.
                        this.StartMode = Enums.StartMode.StartAfresh;
                        result = this.Start();
                        this.StartMode = tmp;
                        // Overwrites the StartAfresh that the recursive call stored, so the shared
                        // start mode matches the caller's restored mode.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        // ToString on an enum yields the member name, such as "QT_Single", which
                        // matches the literal a fresh start sends, and the stored parameters are
                        // replayed unchanged.
                        result = choiceBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// stop this quiz
        /// </summary>
        /// <returns></returns>
        public bool Stop()
        {
            try
            {
                rf21x_api_Base choiceBase = new rf21x_api_Base();
                // Each call uses a new rf21x_api_Base and returns StopQuiz's result as is.
                return choiceBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }
    }
}
