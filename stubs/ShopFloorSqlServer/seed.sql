-- Label data loaded when the shop-floor stand-in creates its database. A label row holds for its
-- manufacturing line while the production date lies between ValidFrom and ValidTo and the
-- production time between ShiftStart (included) and ShiftEnd (excluded).
INSERT INTO ProductLabel VALUES ('1', '2020-01-01', '2099-12-31', '06:00:00', '14:00:00', 'PLANT-A', 'Beldatra Foods', '1 Mill Road', 'MAT-100', 'Rolled oats 500 g', 'A', '24', 'L1', 1, 24, 'CUST-100', 'LOT-A1', '', 'PO-1000', 'ORD-5000');
INSERT INTO ProductLabel VALUES ('1', '2020-01-01', '2099-12-31', '14:00:00', '22:00:00', 'PLANT-A', 'Beldatra Foods', '1 Mill Road', 'MAT-100', 'Rolled oats 500 g', 'B', '24', 'L1', 1, 24, 'CUST-100', 'LOT-B1', '', 'PO-1000', 'ORD-5000');
INSERT INTO ProductLabel VALUES ('2', '2020-01-01', '2099-12-31', '06:00:00', '18:00:00', 'PLANT-A', 'Beldatra Foods', '1 Mill Road', 'MAT-200', 'Muesli 750 g', 'A', '12', 'L2', 1, 12, 'CUST-200', 'LOT-A2', 'Export', 'PO-2000', 'ORD-6000');
INSERT INTO LineSerial VALUES ('1', 0);
INSERT INTO LineSerial VALUES ('2', 1000);
