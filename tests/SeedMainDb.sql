-- Organisation 9001 works in OrganisationDb; 9002's database is BMSPritetoLighting.
-- Every user's password is "secret"; bob's hash carries the $2y$ prefix.
REPLACE INTO Organisation VALUES (9001, 'OrganisationDb', 'OrganisationUser'), (9002, 'BMSPritetoLighting', 'PritetoUser');
REPLACE INTO UserDetails VALUES
    (9001, 'ann@example.com', '$2a$10$33r31THH9CHSK4F.RNun.eC6yUO3HCysxIvqmUdaz469nnJ5g7r0e', 9001),
    (9002, 'bob@example.com', '$2y$10$c6dWbr.4wQFYrD2ht.f0z.NzDFJYzt279/9lX4B6IZuBBwwfIdytG', 9001),
    (9003, 'cat@example.com', '$2a$10$33r31THH9CHSK4F.RNun.eC6yUO3HCysxIvqmUdaz469nnJ5g7r0e', 9002),
    (9004, 'dan.archer.of.northfield@example.com', '$2a$10$33r31THH9CHSK4F.RNun.eC6yUO3HCysxIvqmUdaz469nnJ5g7r0e', 9001);
