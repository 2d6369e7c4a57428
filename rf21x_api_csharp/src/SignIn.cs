/*
 * Starts and stops the SignIn quiz through rf21x_api_Base's shared static state. A fresh Start
 * records QT_Single with parameters 1,1 and sends it. Other modes replay the stored quiz, running
 * a fresh start first when none is stored. Stop calls StopQuiz on a new base object.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 签到
    /// </summary>
    public class SignIn:Question
    {
        #region 签到属性
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        public Enums.StartMode StartMode
        {
            get { return startModeObj; }
            set { this.startModeObj = value; }
        }

        //签到模式
        private Enums.SignInMode signInModeObj;
        /// <summary>
        /// Start does not read SignInMode, so every value starts the same QT_Single 1,1 quiz.
        /// </summary>
        public Enums.SignInMode SignInMode
        {
            get { return signInModeObj; }
            set { this.signInModeObj = value; }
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
                rf21x_api_Base signInbase = new rf21x_api_Base();
                // Only StartAfresh sends a new quiz; other modes reuse rf21x_api_Base's stored
                // quiz, which any question class may have written.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    // Stored type and parameters equal those sent, so a resume repeats QT_Single
                    // 1,1.
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Single;
                    rf21x_api_Base.questionType = Enums.QuestionType.SignIn;

                    rf21x_api_Base.lastQuizParam1 = 1;
                    rf21x_api_Base.lastQuizParam2 = 1;

                    rf21x_api_Base.startMode = this.StartMode;
                    // The stored fields are set before this call, so they stay updated even if it
                    // returns false or throws.
                    result = signInbase.StartQuiz("QT_Single", 1, 1);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // Nothing stored: start afresh, then put the mode back. The inner result
                        // is returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // Recurses one level into the StartAfresh branch; if that throws, this
                        // instance keeps StartAfresh.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Sets the shared startMode back to the caller's mode after the inner call
                        // stored StartAfresh.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        result = signInbase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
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
                rf21x_api_Base signInbase = new rf21x_api_Base();
                return signInbase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
