/*
 * Starts and stops a grading quiz through rf21x_api_Base, whose static fields hold the last
 * started quiz. Start with StartAfresh writes quizType, questionType, a Grade copy and both
 * parameters to that shared state, then sends QT_Single with NumericalGrade. Any other mode
 * replays the stored type and parameters, and if none are stored it first runs a fresh start on
 * itself. Stop only calls StopQuiz on a new base object and reads no state of this instance.
 */
using System;

namespace rf21x_api_csharp
{
    /// <summary>
    /// 计分
    /// </summary>
    public class Grade:Question
    {
        #region 计分属性
        //作答模式
        private Enums.StartMode startModeObj = Enums.StartMode.StartAfresh;
        /// <summary>
        /// Only StartAfresh takes the fresh-start branch of Start. Every other value replays
        /// whatever quiz rf21x_api_Base last stored, which may have been started by another
        /// question class.
        /// </summary>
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


        //最大评分
        private int numericalGradeObj = 9;
        /// <summary>
        /// Defaults to 9 and is sent as the first parameter of QT_Single and stored as
        /// lastQuizParam1; for example, NumericalGrade = 5 sends QT_Single 5,0.
        /// </summary>
        public int NumericalGrade
        {
            get { return numericalGradeObj; }
            set { numericalGradeObj = value; }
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

                //job:call specific api
                rf21x_api_Base gradeBase = new rf21x_api_Base();
                if (this.StartMode == Enums.StartMode.StartAfresh)
                {
                    // Stored as QT_Single with NumericalGrade, matching what gets sent, so a
                    // resume replays the grade scale.
                    rf21x_api_Base.quizType = Enums.RF21xQuizType.QT_Single;
                    rf21x_api_Base.questionType = Enums.QuestionType.Grade;

                    // The shared fields are written before StartQuiz runs, so even if the call
                    // returns false or throws, the stored quiz is updated and a later resume
                    // replays it.
                    rf21x_api_Base.grade = new Grade();

                    rf21x_api_Base.grade.StartMode = this.StartMode;
                    rf21x_api_Base.grade.ModifyMode = this.ModifyMode;
                    rf21x_api_Base.grade.SecracyMode = this.SecracyMode;
                    rf21x_api_Base.grade.NumericalGrade = this.NumericalGrade;

                    rf21x_api_Base.lastQuizParam1 = this.NumericalGrade;
                    rf21x_api_Base.lastQuizParam2 = 0;

                    rf21x_api_Base.startMode = this.StartMode;
                    // NumericalGrade is passed unchecked; unlike Choice there is no 1..10 fallback
                    // here.
                    result = gradeBase.StartQuiz("QT_Single", rf21x_api_Base.grade.NumericalGrade, 0);

                }
                else
                {
                    if (rf21x_api_Base.quizType == Enums.RF21xQuizType.QT_Unknow || rf21x_api_Base.questionType == Enums.QuestionType.None)
                    {
                        // With nothing stored, start afresh first and put the caller's mode back;
                        // the result of the inner call is returned.
                        Enums.StartMode tmp = this.StartMode;
                        this.StartMode = Enums.StartMode.StartAfresh;
                        // The inner call takes the StartAfresh branch, so recursion stops after
                        // one level. If it throws, the two restore lines below are skipped and
                        // this instance keeps StartAfresh.
                        result = this.Start();
                        this.StartMode = tmp;
                        // Overwrites the StartAfresh that the inner call stored, so the shared
                        // startMode ends as the caller's mode although a fresh quiz was sent.
                        rf21x_api_Base.startMode = this.StartMode;
                    }
                    else
                    {
                        rf21x_api_Base.startMode = this.StartMode;
                        result = gradeBase.StartQuiz(rf21x_api_Base.quizType.ToString(), rf21x_api_Base.lastQuizParam1, rf21x_api_Base.lastQuizParam2);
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
                rf21x_api_Base gradeBase = new rf21x_api_Base();
                return gradeBase.StopQuiz();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
