/*
 * Defines the enumerations shared across the API, nested in one sealed class so they are referred
 * to as Enums.X. Choice.Start relies on RF21xQuizType, StartMode and QuestionType to decide how a
 * quiz starts and what it records.
 */
namespace rf21x_api_csharp
{
    public sealed class Enums
    {
        //版本类型
        public enum VersionType
        {
            /// <summary>
            /// The explicit values 0 to 4 stay fixed even if members are reordered.
            /// </summary>
            NoLicense = 0,//无授权无基座
            ProLicenseBaseConnected = 1,//买授权有基座
            ProLicenseBaseNotConnected = 2,//买授权无基座
            EssentialLicenseBaseConnected = 3,//不买授权有基座
            EssentialLicenseBaseNotConnected = 4,//不买授权无基座
        }

        //基座连接类型
        public enum MyVoteBaseType
        {
            /// <summary>
            /// Numbering starts at 1, so the default value 0 names no member.
            /// </summary>
            USB = 1,
            TCPIP = 2
        }

        /// <summary>
        /// 设备类型枚举
        /// </summary>
        public enum RF21xDeviceType
        {
            DT_Unknow,//未知设备
            DT_RF217,//RF217
            DT_RF218,//RF218
            DT_RF219//RF219
        }

        /// <summary>
        /// 设备通信消息类型
        /// </summary>
        public enum RF21xMessageType
        {
            MT_Unknow,//未知消息
            MT_Teacher,//教师端
            MT_Student,//学生端
            MT_SetId//设置设备ID
        }

        //试题类型
        public enum RF21xQuizType
        {
            /// <summary>
            /// Choice.Start treats QT_Unknow as "no recorded quiz". Member names are passed to
            /// StartQuiz as text through ToString, so renaming QT_Single or QT_Number changes what
            /// is sent.
            /// </summary>
            QT_Unknow,  // 未知试题类型
            QT_Rush,    // 抢答
            QT_Single,  // 自由抢答
            QT_Multiple,// 多选
            QT_Number,  // 数字测验
            QT_Text,    // 短信
            QT_Classify,// 归类
            QT_Sort ,// 排序
            Qt_JudgeOrVote,//判断投票

        }

        //作答模式
        public enum StartMode
        {
            /// <summary>
            /// Any value other than StartAfresh makes Choice.Start replay the last recorded quiz
            /// instead of starting a new one.
            /// </summary>
            Continues,
            StartAfresh,
            Resubmit
        }
        //签到模式
        public enum SignInMode
        {
            PressKey,
            PressCode,
            ICCard
        }
        //选择题less enabled
        public enum LessEnabled
        {
            Allowed,
            Disallowed,
            Repeated
        }
        //数字作答修改模式
        public enum ModifyMode
        {
            NotModifiable,
            Modifiable
        }

        //密级模式
        public enum SecrecyMode
        {
            Unclassified,
            Classified
        }

        //选项模式
        public enum OptionsMode
        {
            Letter,
            Number
        }

        //试题类型
        public enum QuestionType
        {
            /// <summary>
            /// Choice.Start treats None, like QT_Unknow, as having no recorded quiz to resume.
            /// </summary>
            None,
            SignIn,
            TrueFalse,
            Choices,
            Grade,
            Sequence,
            Number,
            RushAnswer,
            Message
        }

        public enum TrueFalseMode
        {
            /// <summary>
            /// Numbering from 1 gives YesNo the value 2 and YesNoAbstain the value 3, and leaves
            /// the default value 0 unnamed.
            /// </summary>
            TrueFalse = 1,
            YesNo,
            YesNoAbstain
        }

        //自由抢答数字模式
        public enum NumberMode
        {
            NoRule,
            Numeric
        }
    }
}
