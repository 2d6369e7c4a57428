/*
 * Starts and stops a free number-entry quiz through rf21x_api_Base, whose static fields record the
 * last started quiz for later resumes. A fresh Start stores QT_Number with zero parameters and a
 * Number copy holding the mode, Min and Max, then sends QT_Number 0,0. Other start modes replay
 * the stored type and parameters, first running a fresh start if nothing is stored. Stop calls
 * StopQuiz on a new base object and reads no state of this instance.
 */
using System;

namespace rf21x_api_csharp
{
    public class Number:Question
    {
        #region 数字作答属性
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

        //数字模式
        private Enums.NumberMode numberModeObj;
        /// <summary>
        /// NumberMode, Min and Max start at their zero values. Start copies them onto
        /// rf21x_api_Base.number only; StartQuiz receives 0,0 whatever they hold, so Min = 1 and
        /// Max = 100 still send QT_Number 0,0.
        /// </summary>
        public Enums.NumberMode NumberMode
        {
            get { return numberModeObj; }
            set { this.numberModeObj = value; }
        }
        //数字模式下的Min
        private int min;
        public int Min
        {
            get { return min; }
            set { this.min = value; }
        }
        //数字模式下的Max
        private int max;
        public int Max
        {
            get { return max; }
            set { this.max = value; }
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

                //judge and call specific api
                rf21x_api_Base numberBase = new rf21x_api_Base();
                // Any StartMode other than StartAfresh goes to the resume branch, even when the
                // stored quiz came from a different question class, since all classes share
                // rf21x_api_Base's static fields.
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Number;
                    rf21x_api_Base.questionType = Enums.QuestionType.Number;

                    // Stored copy is separate from this instance, so later property changes here
                    // do not affect it.
                    rf21x_api_Base.number = new Number();

                    rf21x_api_Base.number.StartMode = this.StartMode;
                    rf21x_api_Base.number.ModifyMode = this.ModifyMode;
                    rf21x_api_Base.number.SecracyMode = this.SecracyMode;

                    rf21x_api_Base.number.NumberMode = this.NumberMode;
                    rf21x_api_Base.number.Min = this.Min;
                    rf21x_api_Base.number.Max = this.Max;

                    // Both parameters are set to zero here so that a resume does not reuse values
                    // left by an earlier quiz of another type.
                    rf21x_api_Base.lastQuizParam1 = 0;
                    rf21x_api_Base.lastQuizParam2 = 0;

                    rf21x_api_Base.startMode = this.StartMode;
                    // Quiz type and parameters sent match what is stored, so resuming repeats the
                    // same call.
                    result = numberBase.StartQuiz("QT_Number", 0, 0);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // Nothing stored to resume: start afresh, then restore the caller's mode.
                        // The inner result is returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // There is a single level of recursion, because the inner call sees
                        // StartAfresh. An exception there skips the restore and leaves this
                        // instance in StartAfresh.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Replaces the StartAfresh that the inner call wrote, so the shared
                        // startMode reports the caller's mode.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        result = numberBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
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
                rf21x_api_Base numberBase = new rf21x_api_Base();
                return numberBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

    }


        
    
}
