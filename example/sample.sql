-- Sample rows for the example: one locale, its currency symbol, a token and the server clock.
INSERT INTO Locale (Name, AreaUnit, WeightUnit) VALUES ('NZ', 'ha', 'kg');
INSERT INTO SubstituteToken (Token, TextToSubstitute, CalculationId, IsOther2, Locale) VALUES
    ('$', 'NZ$', 2, FALSE, 'NZ'),
    ('head', 'animal', 3, FALSE, 'Goats');
INSERT INTO [DateTime] (ClientAdjustment) VALUES (90);
