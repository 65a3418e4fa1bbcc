/*
 * Static input checks: e-mail format through the DataAnnotations attribute, and numeric text
 * through a trial float parse.
 */
using System;
using System.ComponentModel.DataAnnotations;

namespace Mellanix
{
    public class RegexUtilities
    {

        public static bool IsValidEmail(string email)
        {
            EmailAddressAttribute emailValidator = new EmailAddressAttribute();
            return emailValidator.IsValid(email);
        }

        public static bool IsNumeric(string numericInput)
        {
            try
            {
                // Any exception, such as on null or non-numeric text, turns into false; parsing
                // follows the current culture.
                float.Parse(numericInput);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
