using System;
using System.Collections.Generic;

namespace GardaTia.UI.Controls
{
    /// <summary>
    /// What frmQuestionEditor sets and reads on the question-type control it places in its panel.
    /// </summary>
    public interface IQuestionType
    {
        string QuestionText { get; set; }

        List<string> Choices { get; set; }

        /// <summary>
        /// One "0" or "1" flag per choice.
        /// </summary>
        List<string> Answer { get; set; }

        Dictionary<string, bool> OptionsAndAnswers { get; set; }

        string AnswerText { get; set; }

        int AnswerTextLength { get; set; }

        int MaxChoices { get; set; }

        int TabIndex1 { get; set; }

        bool MarkCorrectAnswer { get; set; }

        bool EditMode { get; set; }

        bool CheckForAnswer { get; set; }

        bool DoneChecking { get; set; }

        bool BlankChoice { get; set; }

        event EventHandler QuestionChanged;

        /// <summary>
        /// Reads the rows into Choices, Answer and OptionsAndAnswers and sets DoneChecking and
        /// BlankChoice.
        /// </summary>
        void GatherQuestionData();
    }
}
