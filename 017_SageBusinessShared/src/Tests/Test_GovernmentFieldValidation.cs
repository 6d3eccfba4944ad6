/*
 * NUnit tests that feed GovernmentFieldValidation known-good and known-bad bank routing numbers,
 * Sin values and Business Numbers as strings, longs, doubles and ints. Each test creates one new
 * validator, calls an IsValid method and then, in most tests, checks the state the call leaves
 * behind. ErrorInfo must be empty after a pass and non-empty after a rejection, and FormattedSin
 * must be filled after an accepted Sin or Business Number. The routing-number tests loop over
 * arrays with a single validator, so each ErrorInfo check reads state on an instance that earlier
 * calls in the loop also used.
 */
using Sage.Business.Shared.GovernmentFields;
using NUnit.Framework;
using System.Globalization;

namespace Sage.Business.Shared.Tests
{
    [TestFixture]
    public class Test_GovernmentFieldValidation
    {
        /// <summary>
        /// Template for a wrongly rejected value; {0} receives the validator's ErrorInfo, so the
        /// failure shows the validator's own reason.
        /// </summary>
        private string _genericFailMessage = "Should have succeeded, instead presented message: {0}";
        /// <summary>
        /// Has no placeholder, so string.Format with no arguments returns it unchanged.
        /// </summary>
        private string _genericSucceededMessage = "Should have failed, instead succeeded.";
        /// <summary>
        /// Used only by the format test; {0} receives the offending input itself, since that test
        /// checks several values in one method.
        /// </summary>
        private string _succeededOnInvalidValue = "Should have failed, instead determined {0} was valid";
        
        
        /// <summary>
        /// Generically test valid string input
        /// </summary>
        [Test]
        public void TestValidBankRoutingNumberString()
        {
            // The last entry has leading zeros; the long and double lists hold it as a number.
            string[] validValues = new string[] { 
                                                    "123456780",
                                                    "409358926",
                                                    "654983256",
                                                    "985168627",
                                                    "149854531",
                                                    "543245898",
                                                    "576523215",
                                                    "003388402" 
                                                };
            // One validator serves every value in the loop, so each ErrorInfo check reads the
            // state on that one shared instance after the current call.
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach(string val in validValues)
            {
                // 123456780 passes here while 123456789 in the invalid list fails, and the two
                // differ only in their last digit, so acceptance depends on the digits and not
                // just a nine-digit shape.
                if (!gfv.IsValidBankRoutingNumber(val))
                {
                    // Assert.Fail throws, ending the test at the first rejected value with that
                    // value's reason in the message.
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericFailMessage, gfv.ErrorInfo));
                    break;
                }
                else
                {
                    // A pass must leave ErrorInfo as an empty string; if it were null, reading
                    // Length would throw.
                    Assert.IsTrue(gfv.ErrorInfo.Length == 0);
                }
            }
        }

        /// <summary>
        /// Generically test invalid string input
        /// </summary>
        [Test]
        public void TestInvalidBankRoutingNumberString()
        {
            // The first eight are nine digits each and must fail on their digits; the rest fail on
            // shape: "1234" is too short, "ADFE" and "Hello!" hold no digits, "12345678A" has nine
            // characters ending in a letter, and "1 2 3 4 5" has spaces.
            string[] badValues = new string[] {
                                                  "123456789",
                                                  "323423402",
                                                  "452355498",
                                                  "553835564",
                                                  "984565653",
                                                  "213546875",
                                                  "342877875",
                                                  "542313578",
                                                  "1234",
                                                  "ADFE",
                                                  "12345678A",
                                                  "1 2 3 4 5",
                                                  "Hello!",                        
                                              };
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach (string val in badValues)
            {
                if (gfv.IsValidBankRoutingNumber(val))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericSucceededMessage));
                    break;
                }
                else
                {
                    // Each rejection must set a non-empty reason, checked for every value in turn.
                    Assert.IsTrue(gfv.ErrorInfo.Length > 0);
                }
            }
        }
        /// <summary>
        /// Generically test valid long input
        /// </summary>
        [Test]
        public void TestValidBankRoutingNumberLong()
        {
            // Same nine-digit values as the string test; the last one loses its leading zeros.
            long[] validValues = new long[] { 
                                                    123456780,
                                                    409358926,
                                                    654983256,
                                                    985168627,
                                                    149854531,
                                                    543245898,
                                                    576523215,
                                                    3388402
                                                };
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach (long val in validValues)
            {
                // The last value, 3388402, has only seven digits, so this test passes only if the
                // long overload accepts a value with fewer than nine digits, matching the string
                // test's "003388402".
                if (!gfv.IsValidBankRoutingNumber(val))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericFailMessage, gfv.ErrorInfo));
                    break;
                }
                else
                {
                    Assert.IsTrue(gfv.ErrorInfo.Length == 0);
                }
            }
        }

        /// <summary>
        /// Generically test invalid long input
        /// </summary>
        [Test]
        public void TestInvalidBankRoutingNumberLong()
        {
            // Numeric types cannot hold the letter and spacing cases, so only the eight nine-digit
            // values from the string test are repeated.
            long[] badValues = new long[] {
                                                  123456789,
                                                  323423402,
                                                  452355498,
                                                  553835564,
                                                  984565653,
                                                  213546875,
                                                  342877875,
                                                  542313578 
                                              };
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach (long val in badValues)
            {
                if (gfv.IsValidBankRoutingNumber(val))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericSucceededMessage));
                    break;
                }
                else
                {
                    Assert.IsTrue(gfv.ErrorInfo.Length > 0);
                }
            }
        }

        /// <summary>
        /// Generically test valid double input
        /// </summary>
        [Test]
        public void TestValidBankRoutingNumberDouble()
        {
            // Every value is a whole number far below 2^53 (9,007,199,254,740,992), so each is
            // held exactly as a double and matches the long test digit for digit.
            double[] validValues = new double[] { 
                                                    123456780,
                                                    409358926,
                                                    654983256,
                                                    985168627,
                                                    149854531,
                                                    543245898,
                                                    576523215,
                                                    3388402
                                                };
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach (double val in validValues)
            {
                double temp = (double)val;
                if (!gfv.IsValidBankRoutingNumber(temp))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericFailMessage, gfv.ErrorInfo));
                    break;
                }
                else
                {
                    Assert.IsTrue(gfv.ErrorInfo.Length == 0);
                }
            }
        }

        /// <summary>
        /// Generically test invalid double input
        /// </summary>
        [Test]
        public void TestInvalidBankRoutingNumberDouble()
        {
            // The same eight values as the long invalid test, so the double overload must reject
            // the same cases.
            double[] badValues = new double[] {
                                                  123456789,
                                                  323423402,
                                                  452355498,
                                                  553835564,
                                                  984565653,
                                                  213546875,
                                                  342877875,
                                                  542313578 
                                              };
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            foreach (double val in badValues)
            {
                double temp = (double)val;
                if (gfv.IsValidBankRoutingNumber(temp))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _genericSucceededMessage));
                    break;
                }
                else
                {
                    Assert.IsTrue(gfv.ErrorInfo.Length > 0);
                }
            }
        }

        /// <summary>
        /// Test a valid Sin Number string
        /// </summary>
        [Test]
        public void TestValidCheckDigitStringSin()
        {
            // The hyphenated 3-3-3 layout is accepted here, while the underscore and 3-2-5 layouts
            // in TestInvalidFormatSin must be rejected.
            string val = "999-999-998";
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (!gfv.IsValidSin(val))
            {
                Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                           _genericFailMessage, gfv.ErrorInfo));
            }
            else
            {
                // A pass must fill FormattedSin as well as return true.
                Assert.IsTrue(gfv.FormattedSin.Length > 0);
            }
        }
        
        /// <summary>
        /// Test an invalid Sin Number string
        /// </summary>
        [Test]
        public void TestInvalidCheckDigitStringSin()
        {
            // The layout is the accepted 3-3-3 form, so the rejection must come from the digits
            // themselves, and ErrorInfo must give a reason.
            string currVal = "123-456-789";
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (!gfv.IsValidSin(currVal))
            {
                Assert.IsTrue(gfv.ErrorInfo.Length > 0);
            }
            else
            {
                Assert.Fail(_genericSucceededMessage);
            }
        }

        /// <summary>
        /// Test a valid Sin Number int
        /// </summary>
        [Test]
        public void TestValidCheckDigitIntegerSin()
        {
            // Nine digits fit in an int, whose largest value is 2,147,483,647.
            int val = 123456741;
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (!gfv.IsValidSin(val))
            {
                Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                           _genericFailMessage, gfv.ErrorInfo));
            }
            else
            {
                Assert.IsTrue(gfv.FormattedSin.Length > 0);
            }
        }

        /// <summary>
        /// Test an invalid Sin Number integer
        /// </summary>
        [Test]
        public void TestInvalidCheckDigitIntegerSin()
        {
            // Also nine digits, so a rejection here comes from the digit values, not the length.
            int val = 152488685;
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (gfv.IsValidSin(val))
            {
                Assert.Fail(_genericSucceededMessage);
            }
            else
            {
                Assert.IsTrue(gfv.ErrorInfo.Length > 0);
            }
        }

        /// <summary>
        /// Test a valid Business Number string
        /// </summary>
        [Test]
        public void TestValidCheckDigitBusinessNumber()
        {
            // Fifteen characters: nine digits, the letters RP, then four digits; the nine digits
            // are those of the valid Sin "999-999-998".
            string val = "999999998RP2938";
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (!gfv.IsValidBusinessNumber(val))
            {
                Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                           _genericFailMessage, gfv.ErrorInfo));
            }
            else
            {
                // The validator is new, so FormattedSin can only be non-empty if
                // IsValidBusinessNumber itself sets it.
                Assert.IsTrue(gfv.FormattedSin.Length > 0);
            }
        }
        /// <summary>
        /// Test an invalid Business Number string
        /// </summary>
        [Test]
        public void TestInvalidCheckDigitBusinessNumber()
        {
            // Ten digits come before RP here against nine in the valid case, giving sixteen
            // characters, so this value differs in length as well as in its digits.
            string currVal = "9999999997RP2341";
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            if (!gfv.IsValidBusinessNumber(currVal))
            {
                Assert.IsTrue(gfv.ErrorInfo.Length > 0);
            }
            else
            {
                Assert.Fail(_genericSucceededMessage);
            }
        }

        /// <summary>
        /// Test a string and int with invalid format
        /// </summary>
        [Test]
        public void TestInvalidFormatSin()
        {
            // Underscores stand where the valid form has hyphens.
            string stringValue1 = "123_432_535";
            // Groups of 3, 2 and 5 digits, ten digits in all.
            string stringValue2 = "123-23-34563";
            // Letters mixed into space-separated groups.
            string stringValue3 = "12A 23D 34G";
            // Ten digits, one more than a valid value, yet still below the int limit of
            // 2,147,483,647.
            int intValue = 1234567890;
            GovernmentFieldValidation gfv = new GovernmentFieldValidation();
            // Each later value is checked only after the one before it was rejected; since
            // Assert.Fail throws, the nesting works as four checks in a row on one validator, and
            // only the return values are checked, not ErrorInfo.
            if (gfv.IsValidSin(stringValue1))
            {
                Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                           _succeededOnInvalidValue, stringValue1));
            }
            else
            {
                if (gfv.IsValidSin(stringValue2))
                {
                    Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                               _succeededOnInvalidValue, stringValue2));
                }
                else
                {
                    if (gfv.IsValidSin(stringValue3))
                    {
                        Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                                   _succeededOnInvalidValue, stringValue3));
                    }
                    else
                    {
                        if (gfv.IsValidSin(intValue))
                        {
                            Assert.Fail(string.Format(CultureInfo.InvariantCulture,
                                                   _succeededOnInvalidValue, intValue));
                        }
                    }
                }
            }     
        }
    }
}
