-- A small seed: one hospital and outlet; bill dates are relative to today.
INSERT INTO radiology_parameter VALUES ('H1', 'O1', 30, 'N');
INSERT INTO salutation VALUES (1, 'Mr.'), (2, 'Mrs.');
INSERT INTO patient VALUES ('00000011', 1, 'John Smith'), ('00000012', 2, 'Mary Jones'), ('00000013', 1, 'Ravi Kumar');
INSERT INTO procedure_master VALUES ('P01', 'Chest X-Ray'), ('P02', 'CT Brain'), ('P03', 'USG Abdomen');
INSERT INTO bill VALUES
    ('000101', current_date - 5 + time '08:30', '00000011', 'H1', 'O1'),
    ('000102', current_date - 2 + time '23:50', '00000012', 'H1', 'O1'),
    ('000103', current_date - 1 + time '10:00', '00000013', 'H1', 'O1'),
    ('000104', current_date + time '00:10', '00000013', 'H1', 'O1'),
    ('000090', current_date - 40 + time '09:00', '00000012', 'H1', 'O1');
INSERT INTO bill_line VALUES (1, '000101', 1, 'P01'), (2, '000101', 2, 'P02'), (3, '000102', 1, 'P03'), (4, '000103', 1, 'P01'),
    (5, '000103', 2, 'P02'), (6, '000104', 1, 'P01'), (7, '000104', 2, 'P03'), (8, '000090', 1, 'P02');
INSERT INTO scan_result VALUES
    (1, 1, '5001', now() - interval '4 days', 'RAD1', now() - interval '4 days', 'DOC1'),
    (2, 2, '5001', now() - interval '4 days', 'RAD1', NULL, NULL),
    (3, 3, '5002', now() - interval '1 day', 'RAD2', now() - interval '1 day', 'DOC1'),
    (4, 4, '5003', now() - interval '20 hours', 'RAD1', now() - interval '19 hours', 'DOC2'),
    (5, 5, '5003', NULL, NULL, NULL, NULL),
    (6, 6, '5004', now(), 'RAD2', NULL, NULL),
    (7, 7, '5004', now(), 'RAD2', NULL, NULL),
    (8, 8, '5005', now() - interval '39 days', 'RAD1', now() - interval '39 days', 'DOC1');
INSERT INTO result_error_type VALUES ('E1', 'Wrong Patient'), ('E2', 'Wrong Findings'), ('E3', 'Typing Error');
INSERT INTO mandatory_field VALUES ('RD', 'Result Cancellation', 'SRC_ERRORTYPE');
