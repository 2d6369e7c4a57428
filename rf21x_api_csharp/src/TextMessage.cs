/*
 * Starts and stops a QT_Text quiz through rf21x_api_Base, whose static fields keep the last
 * started quiz. A fresh Start stores QT_Text with MsgMaxLength and 1, and sends the same. Other
 * modes replay the stored quiz, running a fresh start first if none is stored. Stop calls StopQuiz
 * on a new base object.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 消息
    /// </summary>
    public class TextMessage : Question
    {
        #region 消息属性
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        public Enums.StartMode StartMode
        {
            get { return startModeObj; }
            set { this.startModeObj = value; }
        }

        //消息代码个数
        private int msgMaxLength;
        /// <summary>
        /// For example, MsgMaxLength = 20 sends QT_Text 20,1 and stores 20 as lastQuizParam1.
        /// </summary>
        public int MsgMaxLength
        {
            get { return msgMaxLength; }
            set { this.msgMaxLength = value; }
        }
        #endregion

        /// <summary>
        /// 开始
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            bool result = false;

            try
            {
               
                rf21x_api_Base textMessageBase = new rf21x_api_Base();
                // Any other StartMode resumes the quiz stored by whichever question class started
                // last.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Text;
                    rf21x_api_Base.questionType = Enums.QuestionType.Message;

                    // MsgMaxLength is stored and sent unchecked; its default is 0.
                    rf21x_api_Base.lastQuizParam1 = this.MsgMaxLength;
                    rf21x_api_Base.lastQuizParam2 = 1;
                    // startMode is written before StartQuiz, like the other fields, so a failed
                    // call still leaves them updated.
                    rf21x_api_Base.startMode = this.StartMode;
                    // Returns here directly; the result variable is used only on the resume path.
                    return textMessageBase.StartQuiz("QT_Text", this.MsgMaxLength, 1);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // Nothing stored: start afresh and restore the mode. The inner result is
                        // returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // There is one level of recursion, because the inner call returns from the
                        // StartAfresh branch. If it throws, StartMode is not restored.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Replaces the StartAfresh stored by the inner call with the caller's
                        // mode.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        result = textMessageBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
                    }
                }
            }
            catch (Exception ex)
            {
                // "throw ex" resets the stack trace.
                throw ex;
            }
            // Reached from the resume branch only; result holds the outcome of StartQuiz or of the
            // inner Start.
            return result;
        }
        /// <summary>
        /// 停止
        /// </summary>
        /// <returns></returns>
        public  bool Stop()
        {
            try
            {
                rf21x_api_Base textMessageBase = new rf21x_api_Base();
                return textMessageBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
