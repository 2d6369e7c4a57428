/*
 * Starts and stops a QT_Rush quiz through rf21x_api_Base's shared static state. A fresh Start
 * records QT_Rush with parameters 1,1 and sends the same. Other modes replay the last stored quiz,
 * running a fresh start first when none exists. No copy of the instance is stored, as StartMode is
 * its only setting.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 抢答
    /// </summary>
    public class RushAnswer:Question
    {
        #region 抢答属性
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        public Enums.StartMode StartMode
        {
            get { return startModeObj; }
            set { this.startModeObj = value; }
        } 
        #endregion
        
        /// <summary>
        /// 开始
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            try
            {
                bool result = false;

                //接口调用
                rf21x_api_Base rushAnswerBase = new rf21x_api_Base();
                // Parameters 1,1 are fixed, so nothing on this class alters what a fresh start
                // sends.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Rush;
                    rf21x_api_Base.questionType = Enums.QuestionType.RushAnswer;

                    // Stored values match the call below, so a resume sends the same QT_Rush 1,1.
                    rf21x_api_Base.lastQuizParam1 = 1;
                    rf21x_api_Base.lastQuizParam2 = 1;

                    rf21x_api_Base.startMode = this.StartMode;
                    result = rushAnswerBase.StartQuiz("QT_Rush", 1, 1);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // With no stored quiz, start afresh and restore the mode; the inner result
                        // is returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // Recurses once into the StartAfresh branch; if that throws, StartMode is
                        // not restored.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Set after the restore so the shared startMode shows the caller's mode,
                        // not the StartAfresh used by the inner call.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        // Replays the stored quiz, which can belong to another class; for example,
                        // a Sequence start with default settings leaves QT_Number 9,1 to be sent
                        // here.
                        result = rushAnswerBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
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
                rf21x_api_Base rushAnswerBase = new rf21x_api_Base();
                return rushAnswerBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
